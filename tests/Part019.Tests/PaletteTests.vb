Imports System.Linq
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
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

    Private Shared Function NewLoader() As Loader.ModuleLoader
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Return loader
    End Function

    ' The desktop loader finds the 3D palettes of the add-on in the module folder; the buckets
    ' palette says it is not enabled and is not offered.
    <Fact>
    Public Sub LoaderFindsThe3DPalettes()
        Dim names = NewLoader().PaletteInfoCollection().Where(Function(i) i.Type.Assembly.GetName().Name.StartsWith("019_")).Select(Function(i) i.Type.Name).OrderBy(Function(n) n, StringComparer.Ordinal)

        Assert.Equal({"Palette3DFocusCadfaster", "palette3DSingleCadFaster"}, names)
    End Sub

    ' The 3D palette, given a player with a model, creates its engine on Load, which hosts the
    ' viewer, and the viewer opens the model's stream through the engine's bridge.
    <Fact>
    Public Sub PaletteLoadsItsEngineViewerAndBridge()
        Dim cube As New Cube()
        Dim model As DataModel.Model = cube.Models.Add()
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim loader = NewLoader()
        Dim player As New SingleModelPlayer(New CubePlayer(loader, Nothing), loader, Nothing)
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(New Guid("97B90A12-3A91-419d-9553-482B11193FF2"), player)
        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Try
                palette.Load()
            Catch ex As EntryPointNotFoundException
                ' user32's PostMessage is not there on Mono: the engine posts the viewer window its
                ' "open the stream" message (&H401), delivered here as the window would receive it.
            End Try
            Dim viewer = palette.UserControl.Controls.OfType(Of AxWebStep4DirectX.AxWebStepCtlX)().Single()
            Dim posted = Message.Create(viewer.Handle, &H401, IntPtr.Zero, IntPtr.Zero)
            viewer.GetType().GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(viewer, {posted})
            Dim control = CType(viewer.getThis(), WebStep.WebStepCtl)
            Assert.Single(control.Viewports)
            Assert.NotNull(control.OpenedUrl)
            ' The document was opened (an add-in failure would have stopped it before the engine
            ' was notified); the engine's own handling of the notification posts messages again.
            Assert.IsType(Of EntryPointNotFoundException)(control.LastCallbackError)
        End Using
        palette.Unload()
    End Sub

End Class
