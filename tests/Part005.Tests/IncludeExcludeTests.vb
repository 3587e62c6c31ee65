Imports Belritro.Simplebim.Developer.Core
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

    ' The launcher's export step (023 DesktopApplication.StartupItems.vb, script key export) calls
    ' Tools.SetExportRows on the active view. The importer's own table step waits behind hidden
    ' ids (015 CubeImporter.CreateModelTables), so the tables are made by part 013's builder
    ' (Tables.AddTables, as its upgrade layer calls it) with the group category root the layers add.
    ' A wall row with 3D geometry and the included columns get the TYPE export mark; the
    ' IfcDistributionPort table, known by its IFC4 entity identity, goes the port way: its included
    ' column is marked, and the job stops at its row: IsDistributionPortRowViewIncluded
    ' (IncludeExcludeEngine.RowQueries.vb:201-209) looks for the jump column "IFC:J:SOURCEANDSINK.SINK", a
    ' key built from the port-type enum names that no table has, so the port row stays unmarked.
    <Fact>
    Public Sub ExportStepMarksTheRowsAndColumnsToExport()
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim model As Model = New Cube().Models.Add()
        Dim tables = Libraries.IFC4.Tables.AddTables(model, Libraries.IFC4.Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)
        Libraries.DC.Classifications.AddGroupCategoryClassification(model)
        Dim actor = model.ReferenceGeometry3D.Actors.Add({0.0, 0, 0, 1, 0, 0, 0, 1, 0}, {0, 1, 2}, False)
        tables("IfcWall").Rows.Add().ReferenceGeometry3D.AddActor(actor.Key)
        tables("IfcDistributionPort").Rows.Add()
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Dim wall As TableView = view.InScopeTables(Libraries.IFC4.EntityKeys.IfcWall)
        Dim port As TableView = view.InScopeTables(Libraries.IFC4.EntityKeys.IfcDistributionPort)
        IncludeExcludeEngine.IncludeColumnView(wall.InScopeColumns.First())
        IncludeExcludeEngine.IncludeColumnView(port.InScopeColumns.First())

        Tools.SetExportRows(view)

        Dim export = Libraries.DC.Classifications.GetClassification(Libraries.DC.Classifications.KEY_SIMPLEBIM_EXPORT, model)
        Assert.True(wall.RowClassifications.HasClassification(export, wall.InScopeRows.First()))
        Assert.True(wall.ColumnClassifications.HasClassification(export, wall.InScopeColumns.First()))
        Assert.True(port.ColumnClassifications.HasClassification(export, port.InScopeColumns.First()))
        Assert.False(port.ColumnClassifications.HasClassification(export, port.InScopeColumns.Last()))
        Assert.False(port.RowClassifications.HasClassification(export, port.InScopeRows.First()))
    End Sub

End Class
