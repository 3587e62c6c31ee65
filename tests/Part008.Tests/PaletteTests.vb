Imports System.Linq
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Xunit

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

    Private Shared Function FindAll(Of T As Control)(root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(FindAll(Of T)(child))
        Next
        Return found
    End Function

    ' The desktop loader finds the movie palette in the module folder; given a player with a model,
    ' Load builds its movie control with the timeline.
    <Fact>
    Public Sub LoaderFindsTheMoviePaletteAndItLoads()
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Dim cubePlayer As New CubePlayer(loader, Nothing)
        Dim player As New SingleModelPlayer(cubePlayer, loader, Nothing)
        cubePlayer.NewCube()
        Dim model As DataModel.Model = cubePlayer.Cube.Models.Add()
        Dim view As New PlainView()
        view.ConnectToModel(model)
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(New Guid("D159F647-7E14-4210-92FC-C790CBD12BF0"), player)
        Assert.Equal("PaletteCMovie", palette.GetType().Name)
        palette.Load()
        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Assert.Equal("ControlCMovie", palette.UserControl.GetType().Name)
            Assert.Single(FindAll(Of Infragistics.Win.UltraWinSchedule.UltraTimelineView)(palette.UserControl))
        End Using
        palette.Unload()
    End Sub

End Class
