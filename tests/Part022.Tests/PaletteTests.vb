Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Xunit

' The Application's event log is shared by every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PaletteTests

    ''' <summary>A model view of the model built in the test.</summary>
    Private Class PlainView
        Inherits DataModelView.ModelView

        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private Shared Function NewLoader() As Loader.ModuleLoader
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Return loader
    End Function

    Private Shared Function FindAll(Of T As Control)(root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(FindAll(Of T)(child))
        Next
        Return found
    End Function

    ' Drops data on a control as Windows Forms does at the end of a drag.
    Private Shared Sub Drop(target As Control, data As Object)
        Dim args As New DragEventArgs(New DataObject(data), 0, 0, 0, DragDropEffects.Link, DragDropEffects.Link)
        GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub

    ' The desktop loader finds the seven palettes of this plug-in in the module folder, each under
    ' its own GUID.
    <Fact>
    Public Sub LoaderFindsTheSevenPalettes()
        Dim infos = NewLoader().PaletteInfoCollection().Where(Function(i) i.Type.Assembly.GetName().Name = "022_BelritrosimplebimDeveloperDeskto").ToList()

        Assert.Equal({"PaletteInfo", "controlDocumentationBrowser", "controlSchemaColumns", "controlSchemaProperties", "paletteEventViewer", "paletteSchemaTables", "paletteStatistics"},
                     infos.Select(Function(i) i.Type.Name).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal(7, infos.Select(Function(i) i.Guid).Distinct().Count())
    End Sub

    ' The event viewer, loaded as the frame loads it, lists each event the application reports,
    ' once, and stops listing after Unload.
    <Fact>
    Public Sub EventViewerListsReportedEvents()
        Dim palette As IPaletteModule = NewLoader().GetPalette(New Guid("B39CEC6C-77BE-1ECE-0BD1-DBCC98EFF1B4"), Nothing)
        palette.Load()
        Belritro.Simplebim.Developer.Core.Application.ReportWarning("Unit is missing")
        Belritro.Simplebim.Developer.Core.Application.ReportError("Model file could not be read")
        palette.Unload()
        Belritro.Simplebim.Developer.Core.Application.ReportError("After unload")

        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Dim grid = FindAll(Of Infragistics.Win.UltraWinGrid.UltraGrid)(palette.UserControl).Single()
            Dim texts = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Select(Function(r) CStr(r.Cells("EventText").Value)).ToList()
            Assert.Equal({"Unit is missing", "Model file could not be read"}, texts)
        End Using
    End Sub

    ' The statistics palette, given a player whose active model view shows a model, lists each
    ' table of the model with its row count.
    <Fact>
    Public Sub StatisticsListsTheActiveModelsTables()
        Dim cube As New Cube()
        Dim model As DataModel.Model = cube.Models.Add()
        Dim table As DataModel.Table = model.Tables.Add(cube.Identities.Add("Wall", "Wall"), 4)
        table.Rows.Add()
        table.Rows.Add()
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim loader = NewLoader()
        Dim player As New SingleModelPlayer(New CubePlayer(loader, Nothing), loader, Nothing)
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(New Guid("349B3176-73DF-4771-9AE5-361EDA02FC80"), player)
        palette.Load()

        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Dim grid = FindAll(Of Infragistics.Win.UltraWinGrid.UltraGrid)(palette.UserControl).Single()
            Dim rows = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Select(Function(r) r.Cells("name").Value & " " & r.Cells("rowcount").Value).ToList()
            Assert.Equal({"Wall 2"}, rows)
        End Using
    End Sub

    ' The schema tables palette, given a player with a new cube and an active model view, lists
    ' the view's tables in its tree, one node per table under the table's identity key.
    <Fact>
    Public Sub SchemaTablesTreeListsTheModelsTables()
        Dim loader = NewLoader()
        Dim cubePlayer As New CubePlayer(loader, Nothing)
        Dim player As New SingleModelPlayer(cubePlayer, loader, Nothing)
        cubePlayer.NewCube()
        Dim cube As Cube = cubePlayer.Cube
        Dim model As DataModel.Model = cube.Models.Add()
        model.Tables.Add(cube.Identities.Add("Wall", "Wall"), 4).Rows.Add()
        model.Tables.Add(cube.Identities.Add("Door", "Door"), 4).Rows.Add()
        Dim view As New PlainView()
        view.ConnectToModel(model)
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(New Guid("DBEB23A4-4FCF-4C33-ACF7-D2F0887289C6"), player)
        palette.Load()

        Dim tree = FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(palette.UserControl).Single()
        Assert.Equal({"Door", "Wall"}, tree.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Select(Function(n) n.Key).OrderBy(Function(k) k))
    End Sub

    ' The schema tables palette, shown filling a form as the palette broker hosts it, lays out its
    ' designer's controls: the header across the top, and the tree below the header and the style row,
    ' overlapping none of them, reaching the form's bottom and right edges.
    <Fact>
    Public Sub SchemaTablesTreeFillsTheAreaBelowItsHeader()
        Dim loader = NewLoader()
        Dim cubePlayer As New CubePlayer(loader, Nothing)
        Dim player As New SingleModelPlayer(cubePlayer, loader, Nothing)
        cubePlayer.NewCube()
        Dim model As DataModel.Model = cubePlayer.Cube.Models.Add()
        For Each name In {"Wall", "Door", "Window"}
            model.Tables.Add(cubePlayer.Cube.Identities.Add(name, name), 4).Rows.Add()
        Next
        Dim view As New PlainView()
        view.ConnectToModel(model)
        player.ActivateModelView(view)
        Dim palette As IPaletteModule = loader.GetPalette(New Guid("DBEB23A4-4FCF-4C33-ACF7-D2F0887289C6"), player)
        palette.Load()

        Using form As New Form()
            form.ClientSize = New Drawing.Size(300, 500)
            palette.UserControl.Dock = DockStyle.Fill
            form.Controls.Add(palette.UserControl)
            form.Show()
            Dim area = palette.UserControl.ClientSize
            Dim header = FindAll(Of Infragistics.Win.Misc.UltraPanel)(palette.UserControl).Single()
            Dim tree = FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(palette.UserControl).Single()

            Assert.Equal(New Drawing.Rectangle(0, 0, area.Width, header.Height), header.Bounds)
            Assert.True(header.Height > 0)
            For Each other As Control In palette.UserControl.Controls
                If other IsNot tree Then Assert.False(other.Bounds.IntersectsWith(tree.Bounds), other.Name & " overlaps the tree")
            Next
            Assert.True(tree.Top >= header.Bottom)
            Assert.True(tree.Height > 0)
            Assert.Equal(New Drawing.Rectangle(0, tree.Top, area.Width, area.Height - tree.Top), tree.Bounds)
        End Using
    End Sub

    ' The schema properties palette shows the table selected in the player: a node for the table
    ' with its identities, the default one marked.
    <Fact>
    Public Sub SchemaPropertiesShowsTheSelectedTable()
        Dim cube As New Cube()
        Dim model As DataModel.Model = cube.Models.Add()
        model.Tables.Add(cube.Identities.Add("Wall", "Wall"), 4).Rows.Add()
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim loader = NewLoader()
        Dim player As New SingleModelPlayer(New CubePlayer(loader, Nothing), loader, Nothing)
        player.ActivateModelView(view)
        Dim palette As IPaletteModule = loader.GetPalette(New Guid("ADF5A486-CAD2-477E-85D3-09312CBE8E77"), player)
        palette.Load()

        player.SetTableViewSelection(view.InScopeTables.Cast(Of DataModelView.TableView)().Single())

        Dim tree = FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(palette.UserControl).First()
        Dim tableNode = tree.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Single()
        Assert.Equal("Wall", tableNode.Text)
        Dim identities = tableNode.Nodes(0)
        Assert.Equal("Identities", identities.Text)
        Assert.Equal({"Wall (default item identifier)"}, identities.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Select(Function(n) n.Text))

        ' Unloaded and given a player again, it empties its tree when another model view is
        ' activated, as a newly loaded one does.
        palette.Unload()
        palette.SetPlayer(player)
        palette.Load()
        player.SetTableViewSelection(view.InScopeTables.Cast(Of DataModelView.TableView)().Single())
        tree = FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(palette.UserControl).First()
        Assert.Equal(1, tree.Nodes.Count)
        Dim otherView As New PlainView()
        otherView.ConnectToModel(model)
        player.ActivateModelView(otherView)
        Assert.Equal(0, tree.Nodes.Count)
    End Sub

    ' The schema columns palette lists the columns of a table dropped on its grid.
    <Fact>
    Public Sub SchemaColumnsListsTheColumnsOfADroppedTable()
        Dim cube As New Cube()
        Dim model As DataModel.Model = cube.Models.Add()
        Dim table As DataModel.Table = model.Tables.Add(cube.Identities.Add("Wall", "Wall"), 4)
        table.Rows.Add().Cells.Add(table.Columns.Add(cube.Identities.Add("Name", "Name"), DataModel.Columns.ColumnType.String).Key, "W1")
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim loader = NewLoader()
        Dim player As New SingleModelPlayer(New CubePlayer(loader, Nothing), loader, Nothing)
        player.ActivateModelView(view)
        Dim palette As IPaletteModule = loader.GetPalette(New Guid("2EFA9C20-EA8D-4932-9DB2-FF93E4278FE1"), player)
        palette.Load()

        Dim grid = FindAll(Of Infragistics.Win.UltraWinGrid.UltraGrid)(palette.UserControl).Single()
        Drop(grid, New DragDropWrapper(view.InScopeTables.Cast(Of DataModelView.TableView)().Single()))

        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Assert.Equal({"Name"}, grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Select(Function(r) CStr(r.Cells("Column-Name").Value)))
        End Using
    End Sub

    ' The documentation browser shows the name and source of an identity dropped on it.
    <Fact>
    Public Sub DocumentationBrowserShowsADroppedIdentity()
        Dim cube As New Cube()
        Dim model As DataModel.Model = cube.Models.Add()
        Dim identity = cube.Identities.Add("Wall", "Wall")
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim palette As IPaletteModule = NewLoader().GetPalette(New Guid("6717C2F8-8AA0-4650-8FCD-E8A74B4F0330"), Nothing)

        Drop(palette.UserControl, New DragDropWrapper(identity, view))

        Dim texts = FindAll(Of Label)(palette.UserControl).Select(Function(l) l.Text).ToList()
        Assert.Contains("Wall", texts)
    End Sub

End Class
