Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

' A model view with no drag solver, for the tests that need a view over a model.
Friend NotInheritable Class PlainView
    Inherits ModelView
    Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
        Get
            Return Nothing
        End Get
    End Property
End Class
