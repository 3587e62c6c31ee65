' Plain stand-in for the COM interop assembly "WebStep" of the WebStep 4 DirectX 3D viewer (an
' ActiveX control that can't be had): the interfaces and enums part 019 calls, with the members
' it calls. Values of the enums are the stand-in's own. No renderer is rebuilt: WebStepCtl.vb
' keeps what it is given and raises the notifications the engine handles.
' Beyond the called members, three are here for the engine helpers part 019 names but does not
' hold (SetNotificationHandler, RemoveAllViewports, the clipping-plane members of I3DComponent):
' IWebStepCtl.setNotificationHandler / deleteViewport, ICF_ViewPort.addClippingPlane /
' removeClippingPlane.
Namespace WebStep

    Public Enum WSEventType
        MouseLeftButtonUp = 0
        MouseLeftButtonDown = 1
        ActiveViewportChanged = 2
        DocumentOpened = 3
        ViewportCreated = 4
        ViewpointChanged = 5
        DocumentCompletelyOpen = 6
    End Enum

    Public Enum WSGeometryType
        triangleSet = 0
        pointSet = 1
        geometry3d = 2
    End Enum

    Public Enum WSMouseButtonAction
        wsmbaNone = 0
        wsmbaRotate
        wsmbaZoom
        wsmbaPan
        wsmbaFocus
        wsmbaAreaSelection
        wsmbaClippingEdit
        wsmbaMeasure
        wsmbaCameraWalk
    End Enum

    Public Enum WSProjectionType
        WS_PERSPECTIVE = 0
        WS_OTHO = 1
        wsPOrtogonalProjection = 1
    End Enum

    Public Enum WSDisplayType
        wsdShaded = 0
        _WSFillMode = 0
        _WSWireframeMode = 1
    End Enum

    Public Interface ICF_NotificationEvent
        Sub [get](ByRef eventID As WSEventType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        Sub get2(ByRef eventID As WSEventType, ByRef itemType As WSGeometryType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
    End Interface

    Public Interface ICF_Notification
        Function receiveEvent(ByVal notification As ICF_NotificationEvent) As Integer
    End Interface

    Public Interface ICF_MouseButtonLogic
        ' flags: mouse button and modifier key bits; action: what a drag with them does.
        Sub [set](ByVal flags As Integer, ByVal action As WSMouseButtonAction)
    End Interface

    Public Interface ICF_ViewPort
        Function getID() As Integer
        Sub drawOneFrame()
        Sub getModelViewMatrix(ByRef matrix As Double())
        Sub setModelViewMatrix(ByVal matrix As Double())
        Function getViewZoomLevel() As Double
        Sub setViewZoomLevel(ByVal zoomLevel As Double)
        Sub setRotationCenterPoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Sub setFixedRotationAxis(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Sub getFrustumPlanes(ByRef planes As Double())
        Sub getClippingPlaneInfo(ByVal clippingPlaneID As String, ByRef params As Double())
        Sub addClippingPlane(ByVal clippingPlaneID As String, ByVal normalX As Double, ByVal normalY As Double, ByVal normalZ As Double, ByVal pointX As Double, ByVal pointY As Double, ByVal pointZ As Double)
        Sub removeClippingPlane(ByVal clippingPlaneID As String)
    End Interface

    Public Interface ICF_3dComponent
        Sub setMaterial(ByVal material As Double(), ByVal override As Integer)
        Sub getMaterial(ByRef material As Double())
        Sub changeFeatureMaterial(ByVal featureName As String, ByVal material As Double(), ByVal featureColors As Double(), ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal override As Integer)
        Sub setVisible(ByVal visible As UShort)
        Sub getTransformation(ByRef matrix As Double())
        Sub setTransformation(ByVal matrix As Double())
        Sub setTransparency(ByVal transparency As Double, ByVal override As Integer)
    End Interface

    Public Interface ICF_Grid
        Function getId() As Integer
        Sub createGridLine(ByVal name As String, ByVal partName As String, ByVal transformation As Double(), ByVal material As Double(), ByVal label As String, ByVal componentType As String, ByVal flags As UInteger, ByVal labelSize As Integer, ByVal labelStyle As Integer, ByVal labelWidth As Integer, ByVal labelHeight As Integer, ByVal labelOffset As Integer, ByVal labelR As Single, ByVal labelG As Single, ByVal labelB As Single, ByVal startPoint As Single(), ByVal endPoint As Single())
        Sub setGridLineMaterial(ByVal name As String, ByVal material As Double(), ByVal r As Single, ByVal g As Single, ByVal b As Single)
        Sub setGridLineTransformation(ByVal name As String, ByVal matrix As Double(), ByVal startPoint As Single(), ByVal endPoint As Single())
        Sub showGridLine(ByVal name As String)
        Sub hideGridLine(ByVal name As String)
    End Interface

    Public Interface ICF_3dDocument
        Function getComponent(ByVal name As String) As ICF_3dComponent
        Function getSelectedItems() As String()
        Sub commitChanges()
        Function createGrid() As ICF_Grid
        Sub removeGrid(ByVal id As Integer)
        Sub deleteComponent(ByVal name As String)
    End Interface

    Public Interface IImport
        Sub startProgress(ByVal text As String, ByVal maximum As UInteger)
        Sub stepProgress(ByVal position As UInteger)
        Sub stopProgress()
        Function partExists(ByVal name As String) As Integer
        Sub createNewPlaceholderPart(ByVal name As String, ByVal vertexValueCount As UInteger, ByVal indexCount As UInteger, ByVal partCount As UInteger, ByVal bounds As Double())
        Sub createNewPart3(ByVal name As String, ByVal vertices As Single(), ByVal normals As Single(), ByVal texCoords As Single(), ByVal vertexValueCount As UInteger, ByVal indices As UInteger(), ByVal indexCount As UInteger, ByVal groupSizes As UInteger(), ByVal groupCount As UInteger, ByVal colors As Single(), ByVal colorCount As UInteger, ByVal edgeIndices As UInteger(), ByVal edgeIndexCount As UInteger, ByVal geometryType As WSGeometryType)
        Sub createNewComponent(ByVal partName As String, ByVal componentName As String, ByVal componentType As String, ByVal parentName As String, ByVal transformation As Double(), ByVal material As Double(), ByVal materialMode As Integer, ByVal materials As Double(), ByVal materialCount As UInteger, ByVal userData As Object)
        Sub createNewComponent3(ByVal partName As String, ByVal componentName As String, ByVal componentType As String, ByVal parentName As String, ByVal transformation As Double(), ByVal material As Double(), ByVal materialMode As Integer, ByVal materials As Double(), ByVal featureColors As Double(), ByVal materialCount As UInteger, ByVal userData As Object, ByVal geometryType As WSGeometryType)
        Sub commitScene()
        Sub showMeasurement(ByVal id As String)
        Sub hideMeasurement(ByVal id As String)
        Sub removeMeasurement(ByVal id As String)
    End Interface

    ''' <summary>The importer handed to an add-in also offers this interface (the add-in casts to it).</summary>
    Public Interface ISimpleImport
    End Interface

    Public Interface IWebStepBridgeAddin
        Sub initialize(ByVal iWebStep As IImport)
        Sub openURL(ByVal fileURL As String)
        Function supportedExtensions() As String
        Function getVersionString() As String
    End Interface

    Public Interface IWebStepCtl
        Function getHWND() As IntPtr
        Sub getWindowSize(ByRef width As UInteger, ByRef height As UInteger)
        Function createViewport(ByVal x1 As UInteger, ByVal y1 As UInteger, ByVal x2 As UInteger, ByVal y2 As UInteger) As ICF_ViewPort
        Sub deleteViewport(ByVal id As Integer)
        Function getViewport(ByVal id As Integer) As ICF_ViewPort
        Function getActiveViewport() As ICF_ViewPort
        Sub setActiveViewport(ByVal id As Integer)
        Function createMouseButtonLogic() As ICF_MouseButtonLogic
        Sub setActiveMouseButtonLogic(ByVal logic As ICF_MouseButtonLogic)
        Sub setNotificationHandler(ByVal handler As ICF_Notification)
        Function getDocument() As ICF_3dDocument
        Sub openStream(ByVal addin As IWebStepBridgeAddin, ByVal url As String)
        Sub setRegistrationKeys(ByVal key1 As Integer, ByVal key2 As Integer)
        Sub setGradientColors(ByVal r1 As Double, ByVal g1 As Double, ByVal b1 As Double, ByVal r2 As Double, ByVal g2 As Double, ByVal b2 As Double)
        Sub setScale(ByVal unitSymbol As String, ByVal scale As Double)
        Sub enableMeasurementTool(ByVal enable As Integer)
        Sub takeSnapshot()
        Sub fitAll()
        Sub pauseRendering()
        Sub continueRendering()
        Property mProjectionType As WSProjectionType
        Property mDisplayType As WSDisplayType
        Property mPerfomanceControlValue As Integer
        Property mDlgNeedStyles As Integer
    End Interface

End Namespace
