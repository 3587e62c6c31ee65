Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinSchedule
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PaletteTests

    Private Shared ReadOnly MovieGuid As New Guid("D159F647-7E14-4210-92FC-C790CBD12BF0")

    ''' <summary>A model view of the model built in the test.</summary>
    Private Class PlainView
        Inherits DataModelView.ModelView

        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private Shared Function FindAll(Of T As Control)(root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(FindAll(Of T)(child))
        Next
        Return found
    End Function

    ''' <summary>The desktop loader (module folder opt/) and a player of a new cube.</summary>
    Private Shared Function NewPlayer(ByRef loader As Loader.ModuleLoader) As SingleModelPlayer
        loader = New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Dim cubePlayer As New CubePlayer(loader, Nothing)
        Dim player As New SingleModelPlayer(cubePlayer, loader, Nothing)
        cubePlayer.NewCube()
        Return player
    End Function

    ' The desktop loader finds the movie palette in the module folder; given a player with a model,
    ' Load builds its movie control with the timeline. Play and Render need the 3D palette: with
    ' none among the player's palettes they are off.
    <Fact>
    Public Sub LoaderFindsTheMoviePaletteAndItLoads()
        Dim loader As Loader.ModuleLoader = Nothing
        Dim player As SingleModelPlayer = NewPlayer(loader)
        Dim view As New PlainView()
        view.ConnectToModel(player.Cube.Models.Add())
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(MovieGuid, player)
        Assert.Equal("PaletteCMovie", palette.GetType().Name)
        palette.Load()
        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Assert.Equal("ControlCMovie", palette.UserControl.GetType().Name)
            Assert.Single(FindAll(Of UltraTimelineView)(palette.UserControl))
            Assert.False(palette.UserControl.Controls.Find("ucmdPlay", True).Single().Enabled)
            Assert.False(palette.UserControl.Controls.Find("ucmdRender", True).Single().Enabled)
        End Using
        palette.Unload()
    End Sub

    ' A row group of the model view whose rows carry start dates (the group property the task menu
    ' offers: DateTime, Min), dragged onto the timeline, is taken as a link (the drop makes its
    ' tasks). The drop itself stops before any task is made: UltraTimelineView.OwnerFromPoint reads
    ' the owners through the data member KeyLookup.GetString(2454), a hidden string whose stand-in
    ' text names no member of CalendarData.
    <Fact>
    Public Sub TimelineTakesAGroupOfDatedRowsFromTheModelView()
        Dim loader As Loader.ModuleLoader = Nothing
        Dim player As SingleModelPlayer = NewPlayer(loader)
        Dim cube As Cube = player.Cube
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim start As Identification.IdentityBase = cube.Identities.Add("Start", "Start")
        Dim column As ColumnBase = table.Columns.Add(start, ColumnType.DateTime, AggregationType.Single)
        Dim group As RowGroupBase = model.Groups.Add("Walls", RowGroupType.Manual)
        For Each d As Date In {#2026-01-05 08:00#, #2026-01-09 16:00#}
            Dim row As Row = table.Rows.Add()
            row.Cells.Add(column.Key, New DateTimeValue(d))
            CType(group, ManualRowGroup).AddRow(row)
        Next
        group.GroupProperties.Add(start, ColumnType.DateTime, AggregationType.Min)
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim viewGroup As RowViewGroup = view.InScopeGroups.Add(group)
        view.FilteredInGroups.Add(viewGroup)
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(MovieGuid, player)
        palette.Load()
        Dim timeline As UltraTimelineView = FindAll(Of UltraTimelineView)(palette.UserControl).Single()
        Dim data As New DataObject(New DragDropWrapper(New RowViewGroupCollection(viewGroup), view))
        Dim e As New DragEventArgs(data, 0, 200, 30, DragDropEffects.All, DragDropEffects.None)
        GetType(Control).GetMethod("OnDragEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(timeline, {e})

        Assert.Equal(DragDropEffects.Link, e.Effect)
        palette.Unload()
    End Sub

End Class
