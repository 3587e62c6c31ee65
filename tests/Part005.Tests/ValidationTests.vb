Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Editor.Core.Common
Imports Xunit

Public Class ValidationTests

    ''' <summary>
    ''' PlainView is a concrete ModelView with no drag solver. It is enough to hold the model so
    ''' that a validation engine can be created for it.
    ''' </summary>
    Private NotInheritable Class PlainView
        Inherits ModelView
        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ' A view without validation rules gets a NotValidated table result, which is not validated.
    <Fact>
    Public Sub TableResultOfAViewWithoutRulesIsNotValidated()
        Dim model As Model = New Cube().Models.Add()
        ' The wall table gets one row so that the view has a table for InScopeTables.First() to
        ' return.
        model.Tables.Add(Libraries.DC.Identities.GetIdentity("IfcWall", model).Key, 1).Rows.Add()
        Dim view As New PlainView()
        ' The view is added to the model before the engine is created, and the test reads its
        ' in-scope tables only after this call.
        model.ModelViews.Add(view, Guid.NewGuid())
        Dim engine As ModelViewValidationEngine = ModelViewValidationEngine.CreateEngine(view)

        Dim result As TableViewValidationResult = engine.GetTableViewValidationResult(view.InScopeTables.First())

        ' Status and IsValidated are checked separately: a NotValidated status must also read as
        ' not validated.
        Assert.Equal(ValidationStatus.NotValidated, result.Status)
        Assert.False(result.IsValidated)
    End Sub

End Class
