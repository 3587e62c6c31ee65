' Two palette modules host a CadFaster3DEngine on top of palette3DBase and expose it to the
' desktop through IPaletteModule. The host calls SetPlayer to supply the player and its active
' model view. Load writes default configuration, builds the engine, selects the renderer and loads
' the model. Unload tears these down and clears the references. The focus palette can also be
' parked in a cache: PutIntoCache saves camera and clipping state and strips the viewports, and
' TakenFromCache restores it through ReUsePalette.
Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D
Imports Belritro.Lorrevan.Developer.Core
Imports Belritro.Lorrevan.Developer.Core.Application
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.Libraries.DC
Imports Belritro.Lorrevan.Developer.Desktop.Common
Imports Belritro.Lorrevan.Developer.Desktop.Geometry3D

Namespace Global.Belritro.Lorrevan.Developer.Desktop.Addon.CadFaster3D
    ''' <summary>
    ''' Buckets variant of the 3D palette; Enabled reports False, and its configuration defaults
    ''' differ from the focus palette's.
    ''' </summary>
    Public Class Palette3DBucketsCadfaster
        Inherits palette3DBase
        Implements IPaletteModule

        ''' <summary>
        ''' Set to True at the end of Unload.
        ''' </summary>
        Private _unloaded As Boolean
        ''' <summary>
        ''' Forwards to InstanceGuid, so the base class and the module interface see the same
        ''' per-instance identifier.
        ''' </summary>
        Protected Overrides ReadOnly Property InternalInstanceGUID As System.Guid
            Get
                Return InstanceGuid
            End Get
        End Property

        Public ReadOnly Property Description() As String Implements IModule.Description
            Get
                Return "3D Palette Buckets"
            End Get
        End Property

        Public ReadOnly Property Enabled() As Boolean Implements IModule.Enabled
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Guid() As System.Guid Implements IModule.Guid
            Get
                Return New System.Guid("2743E0A8-8B8D-47ed-AB6F-E02786C4C316")
            End Get
        End Property

        Public ReadOnly Property Image() As System.Drawing.Bitmap Implements IModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IModule.Name
            Get
                Return "BuildViz Palette"
            End Get
        End Property

        Private _instanceGuid As Guid
        Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
            Get
                ' Guid.Empty marks "not yet assigned", so the id is created lazily on first read
                ' and stays fixed for the life of this instance.
                If _instanceGuid = Guid.Empty Then
                    _instanceGuid = Guid.NewGuid
                End If
                Return _instanceGuid
            End Get
        End Property

        ''' <summary>
        ''' Defaults are added before the engine is built and the model loaded; the base loadModel
        ''' runs before the engine's loadModel, which receives the viewport count held in the base's
        ''' _numberOfViewports.
        ''' </summary>
        Public Sub Load() Implements IPaletteModule.Load
            CreateDefaultPaletteConfigurations()
            Engine3D = New CadFaster3DEngine(Me)
            RendererType = palette3DBase.Renderer.WEBSTEP4DirectX
            loadModel()
            Engine3D.loadModel(_numberOfViewports)
        End Sub

        ''' <summary>
        ''' Reads ActiveModelView.ModelView straight away, so the player passed in needs an active
        ''' model view at this point.
        ''' </summary>
        Public Sub SetPlayer(ByVal player As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer) Implements IPaletteModule.SetPlayer
            ModelPlayer = player
            _modelView = ModelPlayer.ActiveModelView.ModelView
        End Sub

        ''' <summary>
        ''' The base teardown runs first. The Nothing check lets Unload complete even when Load
        ''' never created an engine. Detaching the host and dropping the player and view references
        ''' leaves the instance holding none of them.
        ''' </summary>
        Public Sub Unload() Implements IPaletteModule.Unload

            unLoad3DBase()
            If Not Engine3D Is Nothing Then
                Engine3D.unloadModel()
                Engine3D.setHost(Nothing)
                Engine3D = Nothing
            End If
            ModelPlayer = Nothing
            _modelView = Nothing
            _unloaded = True

        End Sub

        ''' <summary>
        ''' Reading this property has a side effect: it hides the control each time before returning
        ''' it.
        ''' </summary>
        Public ReadOnly Property UserControl() As System.Windows.Forms.UserControl Implements IPaletteModule.UserControl
            Get
                Visible = False

                Return Me
            End Get
        End Property

        Private Sub PaletteModelLoaded() Handles Me.ModelLoaded
        End Sub

        ''' <summary>
        ''' Forwards the drop to the player, with this palette as the sender; ModelPlayer must
        ''' already be set by SetPlayer.
        ''' </summary>
        Protected Overrides Sub notifyDragAndDropLanded(ByVal DragAndDropWrapperGuid As Guid, ByVal content As DragDropContentType)

            ModelPlayer.NotifyDragDropLanded(New DragDropLandedEventArgs(DragAndDropWrapperGuid, content, Me))
        End Sub

        Protected Overrides Sub CreateDefaultPaletteConfigurations()

            ' "NavigationMode" acts as the marker that defaults were already written. If a stored
            ' configuration holds only "NavigationMode", none of the other keys are added, even if
            ' they are absent.
            If Not ConfigurationObject.Configuration.Contains("NavigationMode") Then
                AddDefaultConfiguration("WorkingMode", "Projection")
                AddDefaultConfiguration("NavigationMode", "None")
                AddDefaultConfiguration("NavigationGrid")
                AddDefaultConfiguration("ShowStampInformation")
                AddDefaultConfiguration("ActionPerformedOnObject")
                AddDefaultConfiguration("BackgroundStart")
                AddDefaultConfiguration("BackgroundType", "Solid")
                AddDefaultConfiguration("CollapsedViewports")
                AddDefaultConfiguration("ShowSiteBorder", "False")
            End If

        End Sub


    End Class


    ''' <summary>
    ''' Focus variant, reported as Enabled. Unlike the buckets palette, it also keeps the active
    ''' model, starts the engine in projection mouse mode and supports the palette cache.
    ''' </summary>
    Public Class Palette3DFocusCadfaster
        Inherits palette3DBase
        Implements IPaletteModule, Belritro.Simplebim.Developer.Core.ICacheableModule

        Private _unloaded As Boolean
        Protected Overrides ReadOnly Property InternalInstanceGUID As System.Guid
            Get
                Return InstanceGuid
            End Get
        End Property

        Public ReadOnly Property Description() As String Implements IModule.Description
            Get
                Return "3D Palette"
            End Get
        End Property

        Public ReadOnly Property Enabled() As Boolean Implements IModule.Enabled
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Guid() As System.Guid Implements IModule.Guid
            Get
                Return New System.Guid("819BD1E0-3F4D-46A3-89AB-A9BB9AAE9CCE")
            End Get
        End Property

        Public ReadOnly Property Image() As System.Drawing.Bitmap Implements IModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IModule.Name
            Get
                Return "3D Palette"
            End Get
        End Property

        Private _instanceGuid As Guid
        Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
            Get
                If _instanceGuid = Guid.Empty Then
                    _instanceGuid = Guid.NewGuid
                End If
                Return _instanceGuid
            End Get
        End Property

        Public Sub Load() Implements IPaletteModule.Load
            CreateDefaultPaletteConfigurations()
            Engine3D = New CadFaster3DEngine(Me)

            ' The mouse mode is set on the freshly built engine before either model load runs.
            CType(Engine3D, CadFaster3DEngine).SetMouseModeInternal(MouseModeType.Projection)
            RendererType = palette3DBase.Renderer.WEBSTEP4DirectX
            loadModel()
            Engine3D.loadModel(_numberOfViewports)

        End Sub

        Public Sub SetPlayer(ByVal player As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer) Implements IPaletteModule.SetPlayer
            ModelPlayer = player
            _modelView = ModelPlayer.ActiveModelView.ModelView
            ' Kept alongside the model view and cleared again in Unload.
            _model = ModelPlayer.ActiveModel
        End Sub

        Public Sub Unload() Implements IPaletteModule.Unload

            unLoad3DBase()
            If Not Engine3D Is Nothing Then
                ' The engine's Unloaded flag is raised before unloadModel and setHost are called
                ' on it.
                CType(Engine3D, CadFaster3DEngine).Unloaded = True
                Engine3D.unloadModel()
                Engine3D.setHost(Nothing)
                Engine3D = Nothing
            End If

            ModelPlayer = Nothing
            _modelView = Nothing
            _model = Nothing
            _unloaded = True

        End Sub

        Public ReadOnly Property UserControl() As System.Windows.Forms.UserControl Implements IPaletteModule.UserControl
            Get
                Visible = False

                Return Me
            End Get
        End Property

        Private Sub PaletteModelLoaded() Handles Me.ModelLoaded
        End Sub

        Protected Overrides Sub notifyDragAndDropLanded(ByVal DragAndDropWrapperGuid As Guid, ByVal content As DragDropContentType)

            ModelPlayer.NotifyDragDropLanded(New DragDropLandedEventArgs(DragAndDropWrapperGuid, content, Me))
        End Sub

        Protected Overrides Sub CreateDefaultPaletteConfigurations()

            If Not ConfigurationObject.Configuration.Contains("NavigationMode") Then
                AddDefaultConfiguration("WorkingMode", "Projection")
                AddDefaultConfiguration("NavigationMode", "None")
                AddDefaultConfiguration("ShowStampInformation")
                AddDefaultConfiguration("ActionPerformedOnObject")
                ' Unlike the buckets palette, this variant gives BackgroundStart a value and also
                ' adds BackgroundEnd and StartClippingPlanes.
                AddDefaultConfiguration("BackgroundStart", "DarkBlue")
                AddDefaultConfiguration("BackgroundEnd")
                AddDefaultConfiguration("NavigationGrid")
                AddDefaultConfiguration("BackgroundType", "Solid")
                AddDefaultConfiguration("CollapsedViewports")
                AddDefaultConfiguration("ShowSiteBorder")
                AddDefaultConfiguration("StartClippingPlanes", "True")
            End If
        End Sub

        ''' <summary>
        ''' Clipping-plane settings are saved and the engine is flagged InCache before anything is
        ''' removed. Camera positions are stored before ResetProjection and RemoveAllViewports, so
        ''' they are captured from the still-present viewports. Afterwards the model is marked not
        ''' ready and the palette is marked as cached.
        ''' </summary>
        Public Sub PutIntoCache() Implements ICacheableModule.PutIntoCache
            Cursor.Current = Cursors.WaitCursor
            TurnOffClippingPlaneButtonAndSaveClippingPlaneConfigurations(False)
            CType(Engine3D, CadFaster3DEngine).InCache = True
            CType(Engine3D, CadFaster3DEngine).storeCameraPositions()
            CType(Engine3D, CadFaster3DEngine).ResetProjection()
            CType(Engine3D, CadFaster3DEngine).RemoveAllViewports()
            Cursor.Current = Cursors.Default
            ModelReady = False
            _inPaletteCache = True
        End Sub

        ''' <summary>
        ''' Both cache flags are cleared before ReUsePalette runs, so the reuse step sees the
        ''' palette and engine as live again.
        ''' </summary>
        Public Sub TakenFromCache() Implements ICacheableModule.TakenFromCache
            _inPaletteCache = False
            CType(Engine3D, CadFaster3DEngine).InCache = False
            ReUsePalette()
        End Sub
    End Class
End Namespace
