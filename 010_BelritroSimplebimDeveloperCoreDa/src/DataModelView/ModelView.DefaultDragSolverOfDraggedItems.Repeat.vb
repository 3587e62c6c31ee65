' Requires each concrete model view to supply a default drag solver, as one part of the partial
' abstract ModelView class.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Math

Namespace DataModelView


    Partial Public MustInherit Class ModelView


        ''' <summary>
        ''' Every non-abstract subclass must override this read-only property, because it is
        ''' declared without an implementation here.
        ''' </summary>
        Public MustOverride ReadOnly Property DefaultDragSolver As DragSolver


    End Class
End Namespace
