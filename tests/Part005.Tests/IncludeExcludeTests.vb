Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Editor.Core.Common
Imports Xunit

Public Class IncludeExcludeTests

    Private NotInheritable Class PlainView
        Inherits ModelView
        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private Shared Function NewView() As PlainView
        Dim model As Model = New Cube().Models.Add()
        Dim table As Table = model.Tables.Add(Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("IfcWall", model).Key, 1)
        table.Rows.Add()
        table.Rows.Add()
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Return view
    End Function

    ' Rows classified as included and excluded are read back so by the model view's engine.
    <Fact>
    Public Sub RowsIncludedAndExcludedAreReportedByTheEngine()
        Dim view As PlainView = NewView()
        Dim engine As IncludeExcludeEngine = IncludeExcludeEngine.CreateEngine(view)
        Dim rows As List(Of RowView) = view.InScopeTables.First().InScopeRows.ToList()

        IncludeExcludeEngine.ClassifyRowViewAsIncluded(rows(0))
        IncludeExcludeEngine.ClassifyRowViewAsExcluded(rows(1))

        Assert.True(engine.IsRowViewIncluded(rows(0)))
        Assert.True(engine.IsRowViewExcluded(rows(1)))
    End Sub

    ' The included classification an engine uses is the one of its own cube, also after another cube's engine.
    <Fact>
    Public Sub EngineOfASecondCubeUsesThatCubesClassifications()
        IncludeExcludeEngine.CreateEngine(NewView())
        Dim view As PlainView = NewView()
        IncludeExcludeEngine.CreateEngine(view)

        Assert.Same(view.Cube.Classifications.Item(IncludeExcludeEngine.IncludedClassification(view.Cube).Key), IncludeExcludeEngine.IncludedClassification(view.Cube))
    End Sub

End Class
