' Runs a 3D palette module on a CadFaster3DEngine, layered on palette3DBase, and gives the palette
' host fixed identity and metadata. SetPlayer stores the player, its active model view and its
' active model. Load then sets up default configurations, creates the engine in 3D mouse mode and
' loads the model into both the base and the engine. Unload shuts down the base and the engine and
' clears every reference. PutIntoCache and TakenFromCache park and revive the palette by toggling
' the cached flags on the palette and the engine.
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players

Public Class palette3DSingleCadFaster
    Inherits palette3DBase

    Implements IPaletteModule, Core.ICacheableModule


#Region "IPaletteModule Members"

    Public ReadOnly Property Enabled() As Boolean Implements IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property [Guid]() As System.Guid Implements IPaletteModule.Guid
        Get
            ' The value is fixed, so every instance reports the same module type identity;
            ' InstanceGuid below is what tells instances apart.
            Return New Guid("{97B90A12-3A91-419d-9553-482B11193FF2}")
        End Get
    End Property

    Public ReadOnly Property Image() As System.Drawing.Bitmap Implements IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IPaletteModule.Name
        Get
            Return "Cad Faster"
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements IPaletteModule.Description
        Get
            Return "Cad Faster"
        End Get
    End Property

    Private _instanceGuid As Guid
    Public ReadOnly Property InstanceGuid() As System.Guid Implements IPaletteModule.InstanceGuid
        Get
            ' The per-instance id is created on first read and then stays the same for the life of
            ' the object.
            If _instanceGuid = Guid.Empty Then
                _instanceGuid = Guid.NewGuid()
            End If
            Return _instanceGuid
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load

        CreateDefaultPaletteConfigurations()
        ' The engine must exist before its mouse mode is set and before Engine3D.loadModel runs at
        ' the end of Load.
        Engine3D = New CadFaster3DEngine(Me)
        CType(Engine3D, CadFaster3DEngine).SetMouseModeInternal(MouseModeType.Mode3D)
        RendererType = Renderer.Other
        ' The base loadModel runs before the engine loads the model with the palette's viewport
        ' count.
        loadModel()
        Engine3D.loadModel(Me._numberOfViewports)

    End Sub
    Public Sub SetPlayer(ByVal player As Players.SingleModelPlayer) Implements IPaletteModule.SetPlayer
        ModelPlayer = player
        _modelView = ModelPlayer.ActiveModelView.ModelView
        _model = ModelPlayer.ActiveModel

    End Sub

    Public Sub Unload() Implements IPaletteModule.Unload

        unLoad3DBase()

        If Not (Engine3D Is Nothing) Then
            ' The engine is marked as unloaded before its model is unloaded and its host is
            ' detached.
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
            ' The control is hidden each time it is handed out, so the host decides when to show
            ' it.
            Me.Visible = False
            Return Me
        End Get
    End Property

    Protected Overrides Sub notifyDragAndDropLanded(ByVal DragAndDropWrapperGuid As Guid, ByVal content As DragDropContentType)
        ModelPlayer.NotifyDragDropLanded(New DragDropLandedEventArgs(DragAndDropWrapperGuid, content, Me))
    End Sub

    Protected Overrides Sub CreateDefaultPaletteConfigurations()
        ' If the configuration already holds "clippingPlaneMinX", it counts as set up, and the
        ' defaults are skipped so they are not added again.
        If ConfigurationObject.Configuration.Contains("clippingPlaneMinX") Then Exit Sub
        AddDefaultConfiguration("EventPViz", "VISUALIZE")
        AddDefaultConfiguration("EventPWhatIf", "WHAT IF?")
        AddDefaultConfiguration("navigationCube")
        AddDefaultConfiguration("eventStartPlayer", "START PLAYER")
        AddDefaultConfiguration("HighlightTextbox", "HIGHLIGHT SPACE")
        AddDefaultConfiguration("viewExtents")

    End Sub

#End Region

    Protected Overrides ReadOnly Property InternalInstanceGUID() As System.Guid
        Get
            Return InstanceGuid
        End Get
    End Property


#Region "ICache Module Members"
    Public Sub PutIntoCache() Implements Core.ICacheableModule.PutIntoCache
        'set palette as cached
        Cursor.Current = Cursors.WaitCursor
        Me.TurnOffClippingPlaneButtonAndSaveClippingPlaneConfigurations(False)
        CType(Engine3D, CadFaster3DEngine).InCache = True
        ' Camera positions are saved before the projection is reset and the viewports are removed,
        ' because those steps would overwrite them.
        CType(Engine3D, CadFaster3DEngine).storeCameraPositions()
        CType(Engine3D, CadFaster3DEngine).ResetProjection()
        CType(Engine3D, CadFaster3DEngine).RemoveAllViewports()
        Cursor.Current = Cursors.Default

        ' The model is marked not ready while the palette sits in the cache.
        ModelReady = False

        Me._inPaletteCache = True

    End Sub

    Public Sub TakenFromCache() Implements Core.ICacheableModule.TakenFromCache

        Me._inPaletteCache = False
        CType(Engine3D, CadFaster3DEngine).InCache = False
        ' Both cached flags are cleared before ReUsePalette runs.
        Call ReUsePalette()
    End Sub

#End Region

End Class
