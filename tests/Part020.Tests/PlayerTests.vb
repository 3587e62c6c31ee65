Imports System.IO
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Xunit

Public Class PlayerTests

    Private Shared Function NewPlayer() As CubePlayer
        Return New CubePlayer(New Belritro.Simplebim.Developer.Desktop.Loader.ModuleLoader(), Nothing)
    End Function

    ' A cube that part 010 wrote to a file is opened by the player, which raises BeforeCubeOpen
    ' with no cube yet and CubeOpened with the cube's models loaded.
    <Fact>
    Public Sub CubePlayerOpensASavedCubeAndRaisesItsOpenEvents()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cube")
        Dim saved As New Cube()
        saved.Models.Add()
        saved.GetStream(fileName).Dispose()

        Dim player As CubePlayer = NewPlayer()
        Dim raised As New List(Of String)
        AddHandler player.BeforeCubeOpen, Sub(source, e) raised.Add("BeforeCubeOpen " & source.HasCube)
        AddHandler player.CubeOpened, Sub(source, e) raised.Add("CubeOpened " & source.Cube.Models.Count)
        Try
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                player.OpenCube(stream)
            End Using
        Finally
            File.Delete(fileName)
        End Try

        Assert.Equal({"BeforeCubeOpen False", "CubeOpened 1"}, raised)
    End Sub

    ' An import asked of the player reaches the frame's handler as a request carrying the file
    ' and the model view; the omitted cubifier is reported as not defined. An export asked with no
    ' file name reaches its handler with the file name not defined.
    <Fact>
    Public Sub ImportAndExportRequestsReachTheirHandlers()
        Dim player As CubePlayer = NewPlayer()
        Dim modelView As Guid = Guid.NewGuid()
        Dim request As ImportModelFileRequestEventArgs = Nothing
        AddHandler player.ImportModelFromFileRequested, Sub(source, e) request = e

        player.ImportModelFromFile("house.ifc", modelView)

        Assert.NotNull(request)
        Assert.Equal("house.ifc", request.FileName)
        Assert.Equal(modelView, request.ModelViewGuid)
        Assert.False(request.DravaRexequenceGuidIsDefined)

        Dim export As ExportModelToFileRequestEventArgs = Nothing
        AddHandler player.ExportModelToFileRequested, Sub(source, e) export = e
        player.ExportModelToFile(Nothing)
        Assert.False(export.FileNameIsDefined)
    End Sub

    Private NotInheritable Class PlainView
        Inherits DataModelView.ModelView
        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ' A row selection set on the model player (as one palette sets it, the others listen) reports
    ' what changed: selecting another row gives it as added and the first as removed.
    <Fact>
    Public Sub RowSelectionChangeReportsAddedAndRemovedRows()
        Dim loader As New Belritro.Simplebim.Developer.Desktop.Loader.ModuleLoader()
        Dim cubePlayer As New CubePlayer(loader, Nothing)
        cubePlayer.NewCube()
        Dim model As DataModel.Model = cubePlayer.Cube.Models.Add()
        Dim walls As DataModel.Table = model.Tables.Add(cubePlayer.Cube.Identities.Add("IfcWall", "Wall"))
        walls.Rows.Add()
        walls.Rows.Add()
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim player As New SingleModelPlayer(cubePlayer, loader, Nothing)
        player.ActivateModelView(view)
        Dim rows = view.InScopeTables.Single().InScopeRows.ToList()
        Dim changes As New List(Of RowViewSelectionChangedEventArgs)
        AddHandler player.RowViewSelectionChanged, Sub(source, e) changes.Add(e)

        player.SetRowViewSelection(rows(0))
        player.SetRowViewSelection(rows(1))

        Assert.Same(rows(1), changes(1).Added.Single())
        Assert.Same(rows(0), changes(1).Removed.Single())
    End Sub

End Class
