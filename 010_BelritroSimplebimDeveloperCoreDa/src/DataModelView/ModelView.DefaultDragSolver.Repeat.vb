' Declares that each concrete model view must supply its own default drag solver.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModelView
  Partial Public MustInherit Class ModelView

    ''' <summary>
    ''' Abstract and read-only, so only derived classes decide which solver is returned.
    ''' </summary>
    Public MustOverride ReadOnly Property DefaultDragSolver As DragSolver

  End Class
End Namespace
