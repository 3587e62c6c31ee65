Imports System.Linq
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units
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

    ''' <summary>The palette's host form, with the status-bar buttons the palette sets (palette3DBase.StatusbarButtons.vb).</summary>
    Private Shared Function NewShell() As Shell
        Dim form As New Shell() With {.StatusBar = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()}
        form.StatusBar.Panels.Add("ButtonNextPalette3DBase")
        form.StatusBar.Panels.Add("ButtonCancel")
        Return form
    End Function

    ''' <summary>
    ''' Loads the add-on's 3D palette, taken from the desktop loader (opt/) by its Guid as the frame
    ''' takes it, on the form, on a model in metres; withWall gives the model a
    ''' wall row with one 3D actor of two triangles (a unit square). On Mono user32's PostMessage is
    ''' missing: the engine's "open the stream" message (&amp;H401) is delivered here as the viewer
    ''' window would receive it.
    ''' </summary>
    Private Shared Function LoadPalette(form As Form, withWall As Boolean, ByRef viewer As WebStep.WebStepCtl) As palette3DBase
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Dim cubePlayer As New CubePlayer(loader, Nothing)
        cubePlayer.NewCube()
        Dim model As DataModel.Model = cubePlayer.Cube.Models.Add()
        model.Units.LengthUnit = New LengthUnit(DimensionalUnitName.Metre)
        Dim geometry As ReferenceGeometry3D = model.ReferenceGeometry3D
        If withWall Then
            Dim a As New Vertex3DWithNormal(0, 0, 0, 0, 0, 1), b As New Vertex3DWithNormal(1, 0, 0, 0, 0, 1), c As New Vertex3DWithNormal(1, 1, 0, 0, 0, 1), d As New Vertex3DWithNormal(0, 1, 0, 0, 0, 1)
            Dim square = geometry.Actors.Add({New Triangle3DWithNormals(a, b, c), New Triangle3DWithNormals(a, c, d)}, 2)
            ' The wall's actor shows the square's geometry item (as part 025 shares one).
            Dim actor = geometry.Actors.Add(square.GeometryItemkey)
            model.Tables.Add(cubePlayer.Cube.Identities.Add("IfcWall", "Wall")).Rows.Add().ReferenceGeometry3D.AddActor(actor.Key)
        End If
        Dim view As New PlainView()
        view.ConnectToModel(model)
        Dim player As New SingleModelPlayer(cubePlayer, loader, Nothing)
        player.ActivateModelView(view)

        Dim palette As IPaletteModule = loader.GetPalette(New Guid("97B90A12-3A91-419d-9553-482B11193FF2"), player)
        form.Controls.Add(palette.UserControl)
        form.Show()
        Try
            palette.Load()
        Catch ex As EntryPointNotFoundException
        End Try
        Dim host = palette.UserControl.Controls.OfType(Of AxWebStep4DirectX.AxWebStepCtlX)().Single()
        host.GetType().GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(host, {Message.Create(host.Handle, &H401, IntPtr.Zero, IntPtr.Zero)})
        viewer = CType(host.getThis(), WebStep.WebStepCtl)
        Return CType(palette, palette3DBase)
    End Function

    ' The desktop loader finds the three 3D palettes of the add-on in the module folder; the
    ' buckets palette, not enabled, is left out of the palettes the frame offers.
    <Fact>
    Public Sub LoaderFindsThe3DPalettes()
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Dim names = Function(infos As IEnumerable(Of Loader.ModuleInfo)) infos.Where(Function(i) i.Type.Assembly.GetName().Name.StartsWith("019_")).Select(Function(i) i.Type.Name).OrderBy(Function(n) n, StringComparer.Ordinal)

        Assert.Equal({"Palette3DBucketsCadfaster", "Palette3DFocusCadfaster", "palette3DSingleCadFaster"}, names(loader.PaletteInfoCollection(True)))
        Assert.Equal({"Palette3DFocusCadfaster", "palette3DSingleCadFaster"}, names(loader.PaletteInfoCollection()))
    End Sub

    ' The 3D palette creates its engine on Load, which hosts the viewer; the viewer opens the
    ' stream through the engine's bridge, which pushes the wall's two triangles into it.
    <Fact>
    Public Sub PalettePushesTheModelGeometryToTheViewer()
        Dim viewer As WebStep.WebStepCtl = Nothing
        Using form = NewShell()
            Dim palette = LoadPalette(form, True, viewer)
            Dim part = viewer.Parts.Values.Single()
            Dim corners = part.Indices.Take(CInt(part.IndexCount)).Select(Function(i) String.Join(" ", part.Vertices.Skip(CInt(3 * i)).Take(3)))
            Assert.Equal({"0 0 0", "1 0 0", "1 1 0", "0 0 0", "1 1 0", "0 1 0"}, corners)
            Assert.Equal(part.Name, viewer.Components.Values.Single().PartName)
            CType(palette, IPaletteModule).Unload()
        End Using
    End Sub

    ' Once the viewer reports the model ready, a camera set on the palette reads back (the
    ' engine asks user32 to repaint the window after giving the viewport its matrix).
    <Fact>
    Public Sub CameraSetOnThePaletteReadsBack()
        Dim viewer As WebStep.WebStepCtl = Nothing
        Using form = NewShell()
            Dim palette = LoadPalette(form, False, viewer)
            Try
                palette.TrySetCamera(0, New Camera3D(New Vector3(10, 0, 0), New Vector3(-1, 0, 0), New Vector3(0, 0, 1), 50))
            Catch ex As EntryPointNotFoundException
            End Try
            Dim camera As Camera3D = Nothing
            Assert.True(palette.TryGetCamera(0, camera))
            Dim text = Function(v As Vector3) String.Format("{0:0.###} {1:0.###} {2:0.###}", v.X, v.Y, v.Z)
            Assert.Equal({"10 0 0", "-1 0 0", "0 0 1"}, {text(camera.Position), text(camera.Direction), text(camera.UpVector)})
            CType(palette, IPaletteModule).Unload()
        End Using
    End Sub

    ' A clipping plane added on the palette in millimetres reaches the viewer's viewport in the
    ' model's metres (the engine then asks user32 to repaint the window, which Mono lacks).
    <Fact>
    Public Sub ClippingPlaneAddedOnThePaletteReachesTheViewer()
        Dim viewer As WebStep.WebStepCtl = Nothing
        Using form = NewShell()
            Dim palette = LoadPalette(form, False, viewer)
            Try
                palette.AddClippingPlane("", New Vector3(0, 0, 1), New Vector3(0, 0, 500), DimensionalUnitName.Millimetre, True)
            Catch ex As EntryPointNotFoundException
            End Try
            Assert.Equal({0, 0, 1, 0, 0, 0.5}, viewer.Viewports.Values.Single().ClippingPlanes.Values.Single())
            CType(palette, IPaletteModule).Unload()
        End Using
    End Sub

    ' Unloading the palette lets the viewer's window be torn down.
    <Fact>
    Public Sub UnloadedPaletteDestroysTheViewerWindow()
        Dim viewer As WebStep.WebStepCtl = Nothing
        Using form = NewShell()
            Dim palette = LoadPalette(form, False, viewer)
            Dim host = palette.Controls.OfType(Of AxWebStep4DirectX.AxWebStepCtlX)().Single()
            CType(palette, IPaletteModule).Unload()
            Assert.False(host.IsHandleCreated)
        End Using
    End Sub

End Class
