' Plain stand-in for the COM object behind the WebStep 4 DirectX viewer control (no renderer):
' it takes the geometry stream an add-in sends through IImport and keeps it (parts, components,
' grids), keeps the viewports, cameras, mouse logics and settings it is given, and raises to the
' registered ICF_Notification the events the engine handles: DocumentOpened and
' DocumentCompletelyOpen once an opened stream is read, MouseLeftButtonDown/Up on a left click.
Namespace WebStep

    ''' <summary>A part as the importer received it: placeholder sizes first, geometry once filled.</summary>
    Public Class WebStepPart
        Public Name As String
        Public Bounds As Double()
        Public GeometryType As WSGeometryType
        Public Vertices As Single()
        Public Normals As Single()
        Public Indices As UInteger()
        Public IndexCount As UInteger
        Public GroupSizes As UInteger()
        Public EdgeIndices As UInteger()
        Public ReadOnly Property IsPlaceholder As Boolean
            Get
                Return Vertices Is Nothing
            End Get
        End Property
    End Class

    Public Class WebStepComponent
        Implements ICF_3dComponent

        Public Name As String
        Public PartName As String
        Public ParentName As String
        Public Transformation As Double()
        Public Material As Double()
        Public Materials As Double()
        Public Visible As Boolean = True
        Public Transparency As Double
        Public ReadOnly FeatureMaterials As New Dictionary(Of String, Double())

        Public Sub setMaterial(material As Double(), override As Integer) Implements ICF_3dComponent.setMaterial
            Me.Material = material
            If override <> 0 Then FeatureMaterials.Clear()
        End Sub

        Public Sub getMaterial(ByRef material As Double()) Implements ICF_3dComponent.getMaterial
            material = If(Me.Material Is Nothing, Nothing, CType(Me.Material.Clone(), Double()))
        End Sub

        Public Sub changeFeatureMaterial(featureName As String, material As Double(), featureColors As Double(), X As Double, Y As Double, Z As Double, override As Integer) Implements ICF_3dComponent.changeFeatureMaterial
            FeatureMaterials(featureName) = material
        End Sub

        Public Sub setVisible(visible As UShort) Implements ICF_3dComponent.setVisible
            Me.Visible = visible <> 0
        End Sub

        Public Sub getTransformation(ByRef matrix As Double()) Implements ICF_3dComponent.getTransformation
            matrix = CType(Transformation.Clone(), Double())
        End Sub

        Public Sub setTransformation(matrix As Double()) Implements ICF_3dComponent.setTransformation
            Transformation = CType(matrix.Clone(), Double())
        End Sub

        Public Sub setTransparency(transparency As Double, override As Integer) Implements ICF_3dComponent.setTransparency
            Me.Transparency = transparency
        End Sub
    End Class

    Public Class WebStepGridLine
        Public PartName As String
        Public Transformation As Double()
        Public Material As Double()
        Public Label As String
        Public StartPoint As Single()
        Public EndPoint As Single()
        Public Visible As Boolean = True
    End Class

    Public Class WebStepGrid
        Implements ICF_Grid

        Private ReadOnly _id As Integer
        Public ReadOnly Lines As New Dictionary(Of String, WebStepGridLine)

        Friend Sub New(id As Integer)
            _id = id
        End Sub

        Public Function getId() As Integer Implements ICF_Grid.getId
            Return _id
        End Function

        Public Sub createGridLine(name As String, partName As String, transformation As Double(), material As Double(), label As String, componentType As String, flags As UInteger, labelSize As Integer, labelStyle As Integer, labelWidth As Integer, labelHeight As Integer, labelOffset As Integer, labelR As Single, labelG As Single, labelB As Single, startPoint As Single(), endPoint As Single()) Implements ICF_Grid.createGridLine
            Lines(name) = New WebStepGridLine With {.PartName = partName, .Transformation = transformation, .Material = material, .Label = label, .StartPoint = startPoint, .EndPoint = endPoint}
        End Sub

        Public Sub setGridLineMaterial(name As String, material As Double(), r As Single, g As Single, b As Single) Implements ICF_Grid.setGridLineMaterial
            Lines(name).Material = material
        End Sub

        Public Sub setGridLineTransformation(name As String, matrix As Double(), startPoint As Single(), endPoint As Single()) Implements ICF_Grid.setGridLineTransformation
            Lines(name).Transformation = matrix
        End Sub

        Public Sub showGridLine(name As String) Implements ICF_Grid.showGridLine
            Lines(name).Visible = True
        End Sub

        Public Sub hideGridLine(name As String) Implements ICF_Grid.hideGridLine
            Lines(name).Visible = False
        End Sub
    End Class

    Public Class WebStepMouseButtonLogic
        Implements ICF_MouseButtonLogic

        Public ReadOnly Actions As New Dictionary(Of Integer, WSMouseButtonAction)

        Public Sub [set](flags As Integer, action As WSMouseButtonAction) Implements ICF_MouseButtonLogic.set
            Actions(flags) = action
        End Sub
    End Class

    ''' <summary>A viewport: its window rectangle and the camera it was given.</summary>
    Public Class WebStepViewport
        Implements ICF_ViewPort

        Private ReadOnly _owner As WebStepCtl
        Private ReadOnly _id As Integer
        Public Rectangle As Rectangle
        Public ModelViewMatrix As Double() = {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
        Public ZoomLevel As Double = 1
        Public RotationCenter As Double() = {0, 0, 0}
        Public FixedRotationAxis As Double()
        Public FrameCount As Integer
        ''' <summary>Per plane: normal X, Y, Z, then point X, Y, Z.</summary>
        Public ReadOnly ClippingPlanes As New Dictionary(Of String, Double())

        Friend Sub New(owner As WebStepCtl, id As Integer, rectangle As Rectangle)
            _owner = owner
            _id = id
            Me.Rectangle = rectangle
        End Sub

        Public Function getID() As Integer Implements ICF_ViewPort.getID
            Return _id
        End Function

        Public Sub drawOneFrame() Implements ICF_ViewPort.drawOneFrame
            FrameCount += 1
            _owner.Invalidate(Rectangle)
        End Sub

        Public Sub getModelViewMatrix(ByRef matrix As Double()) Implements ICF_ViewPort.getModelViewMatrix
            matrix = CType(ModelViewMatrix.Clone(), Double())
        End Sub

        Public Sub setModelViewMatrix(matrix As Double()) Implements ICF_ViewPort.setModelViewMatrix
            ModelViewMatrix = CType(matrix.Clone(), Double())
        End Sub

        Public Function getViewZoomLevel() As Double Implements ICF_ViewPort.getViewZoomLevel
            Return ZoomLevel
        End Function

        Public Sub setViewZoomLevel(zoomLevel As Double) Implements ICF_ViewPort.setViewZoomLevel
            Me.ZoomLevel = zoomLevel
        End Sub

        Public Sub setRotationCenterPoint(X As Double, Y As Double, Z As Double) Implements ICF_ViewPort.setRotationCenterPoint
            RotationCenter = New Double() {X, Y, Z}
        End Sub

        Public Sub setFixedRotationAxis(X As Double, Y As Double, Z As Double) Implements ICF_ViewPort.setFixedRotationAxis
            FixedRotationAxis = New Double() {X, Y, Z}
        End Sub

        ''' <summary>Nothing is rendered, so no frustum is computed: the array is left as given.</summary>
        Public Sub getFrustumPlanes(ByRef planes As Double()) Implements ICF_ViewPort.getFrustumPlanes
        End Sub

        Public Sub getClippingPlaneInfo(clippingPlaneID As String, ByRef params As Double()) Implements ICF_ViewPort.getClippingPlaneInfo
            Array.Copy(ClippingPlanes(clippingPlaneID), params, 6)
        End Sub

        Public Sub addClippingPlane(clippingPlaneID As String, normalX As Double, normalY As Double, normalZ As Double, pointX As Double, pointY As Double, pointZ As Double) Implements ICF_ViewPort.addClippingPlane
            ClippingPlanes(clippingPlaneID) = New Double() {normalX, normalY, normalZ, pointX, pointY, pointZ}
        End Sub

        Public Sub removeClippingPlane(clippingPlaneID As String) Implements ICF_ViewPort.removeClippingPlane
            ClippingPlanes.Remove(clippingPlaneID)
        End Sub
    End Class

    Friend Class WebStepNotificationEvent
        Implements ICF_NotificationEvent

        Private ReadOnly _eventID As WSEventType
        Private ReadOnly _id As String
        Private ReadOnly _x, _y, _z As Double

        Friend Sub New(eventID As WSEventType, id As String, x As Double, y As Double, z As Double)
            _eventID = eventID : _id = id : _x = x : _y = y : _z = z
        End Sub

        Public Sub [get](ByRef eventID As WSEventType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) Implements ICF_NotificationEvent.get
            eventID = _eventID : id = _id : X = _x : Y = _y : Z = _z
        End Sub

        Public Sub get2(ByRef eventID As WSEventType, ByRef itemType As WSGeometryType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) Implements ICF_NotificationEvent.get2
            [get](eventID, id, X, Y, Z)
        End Sub
    End Class

    ''' <summary>
    ''' The viewer's COM object: control interface, importer and 3D document in one, as the
    ''' engine casts it to each of them.
    ''' </summary>
    Public Class WebStepCtl
        Implements IWebStepCtl, IImport, ISimpleImport, ICF_3dDocument

        Private ReadOnly _control As Control
        Private _handler As ICF_Notification
        Private _nextViewportId As Integer
        Private _nextGridId As Integer
        Private _activeViewport As WebStepViewport

        Public ReadOnly Viewports As New Dictionary(Of Integer, WebStepViewport)
        Public ReadOnly Parts As New Dictionary(Of String, WebStepPart)
        Public ReadOnly Components As New Dictionary(Of String, WebStepComponent)
        Public ReadOnly GridsById As New Dictionary(Of Integer, WebStepGrid)
        Public ReadOnly SelectedItems As New List(Of String)
        Public ActiveMouseButtonLogic As ICF_MouseButtonLogic
        Public RegistrationKeys As Integer()
        Public GradientColors As Double()
        Public ScaleUnit As String
        Public Scale As Double
        Public MeasurementToolEnabled As Boolean
        Public RenderingPaused As Boolean
        Public ProgressText As String
        Public ProgressMaximum As UInteger
        Public ProgressPosition As UInteger
        Public CommittedScenes As Integer
        ''' <summary>Measurements by id: shown (True) or hidden (False).</summary>
        Public Measurements As New Dictionary(Of String, Boolean)
        Public OpenedUrl As String
        Public LastCallbackError As Exception
        Public Property mProjectionType As WSProjectionType Implements IWebStepCtl.mProjectionType
        Public Property mDisplayType As WSDisplayType Implements IWebStepCtl.mDisplayType
        Public Property mPerfomanceControlValue As Integer Implements IWebStepCtl.mPerfomanceControlValue
        Public Property mDlgNeedStyles As Integer Implements IWebStepCtl.mDlgNeedStyles

        Public Sub New(control As Control)
            _control = control
        End Sub

        ''' <summary>
        ''' Hands one event to the registered handler (none registered: dropped). As across the COM
        ''' boundary of the viewer, an exception from the handler does not come back to the caller:
        ''' it is kept in LastCallbackError.
        ''' </summary>
        Public Sub RaiseNotification(eventID As WSEventType, id As String, x As Double, y As Double, z As Double)
            If _handler Is Nothing Then Return
            Try
                _handler.receiveEvent(New WebStepNotificationEvent(eventID, id, x, y, z))
            Catch ex As Exception
                LastCallbackError = ex
            End Try
        End Sub

        Friend Sub Invalidate(rectangle As Rectangle)
            If Not RenderingPaused Then _control.Invalidate(rectangle)
        End Sub

        Friend Sub OnLeftButton(down As Boolean)
            If _activeViewport Is Nothing Then Return
            Dim c As Double() = _activeViewport.RotationCenter
            RaiseNotification(If(down, WSEventType.MouseLeftButtonDown, WSEventType.MouseLeftButtonUp), _activeViewport.getID().ToString(), c(0), c(1), c(2))
        End Sub

#Region "IWebStepCtl"
        Public Function getHWND() As IntPtr Implements IWebStepCtl.getHWND
            Return _control.Handle
        End Function

        Public Sub getWindowSize(ByRef width As UInteger, ByRef height As UInteger) Implements IWebStepCtl.getWindowSize
            width = CUInt(_control.ClientSize.Width)
            height = CUInt(_control.ClientSize.Height)
        End Sub

        Public Function createViewport(x1 As UInteger, y1 As UInteger, x2 As UInteger, y2 As UInteger) As ICF_ViewPort Implements IWebStepCtl.createViewport
            Dim viewport As New WebStepViewport(Me, _nextViewportId, Rectangle.FromLTRB(CInt(x1), CInt(y1), CInt(x2), CInt(y2)))
            Viewports.Add(_nextViewportId, viewport)
            _nextViewportId += 1
            If _activeViewport Is Nothing Then _activeViewport = viewport
            Return viewport
        End Function

        Public Sub deleteViewport(id As Integer) Implements IWebStepCtl.deleteViewport
            Viewports.Remove(id)
            If _activeViewport IsNot Nothing AndAlso _activeViewport.getID() = id Then _activeViewport = Nothing
        End Sub

        Public Function getViewport(id As Integer) As ICF_ViewPort Implements IWebStepCtl.getViewport
            Dim viewport As WebStepViewport = Nothing
            Viewports.TryGetValue(id, viewport)
            Return viewport
        End Function

        Public Function getActiveViewport() As ICF_ViewPort Implements IWebStepCtl.getActiveViewport
            Return _activeViewport
        End Function

        Public Sub setActiveViewport(id As Integer) Implements IWebStepCtl.setActiveViewport
            _activeViewport = Viewports(id)
        End Sub

        Public Function createMouseButtonLogic() As ICF_MouseButtonLogic Implements IWebStepCtl.createMouseButtonLogic
            Return New WebStepMouseButtonLogic()
        End Function

        Public Sub setActiveMouseButtonLogic(logic As ICF_MouseButtonLogic) Implements IWebStepCtl.setActiveMouseButtonLogic
            ActiveMouseButtonLogic = logic
        End Sub

        Public Sub setNotificationHandler(handler As ICF_Notification) Implements IWebStepCtl.setNotificationHandler
            _handler = handler
        End Sub

        Public Function getDocument() As ICF_3dDocument Implements IWebStepCtl.getDocument
            Return Me
        End Function

        ''' <summary>
        ''' The add-in gets this importer and reads the URL into it, then the document is open. An
        ''' add-in that fails (kept in LastCallbackError) leaves no document opened.
        ''' </summary>
        Public Sub openStream(addin As IWebStepBridgeAddin, url As String) Implements IWebStepCtl.openStream
            OpenedUrl = url
            Try
                addin.initialize(Me)
                addin.openURL(url)
            Catch ex As Exception
                LastCallbackError = ex
                Return
            End Try
            RaiseNotification(WSEventType.DocumentOpened, url, 0, 0, 0)
            RaiseNotification(WSEventType.DocumentCompletelyOpen, url, 0, 0, 0)
        End Sub

        Public Sub setRegistrationKeys(key1 As Integer, key2 As Integer) Implements IWebStepCtl.setRegistrationKeys
            RegistrationKeys = New Integer() {key1, key2}
        End Sub

        Public Sub setGradientColors(r1 As Double, g1 As Double, b1 As Double, r2 As Double, g2 As Double, b2 As Double) Implements IWebStepCtl.setGradientColors
            GradientColors = New Double() {r1, g1, b1, r2, g2, b2}
            _control.BackColor = Color.FromArgb(CInt(r2 * 255), CInt(g2 * 255), CInt(b2 * 255))
        End Sub

        Public Sub setScale(unitSymbol As String, scale As Double) Implements IWebStepCtl.setScale
            ScaleUnit = unitSymbol
            Me.Scale = scale
        End Sub

        Public Sub enableMeasurementTool(enable As Integer) Implements IWebStepCtl.enableMeasurementTool
            MeasurementToolEnabled = enable <> 0
        End Sub

        ''' <summary>Puts the control's picture on the clipboard, as the viewer does with its frame.</summary>
        Public Sub takeSnapshot() Implements IWebStepCtl.takeSnapshot
            Using picture As New Bitmap(Math.Max(1, _control.Width), Math.Max(1, _control.Height))
                _control.DrawToBitmap(picture, New Rectangle(Point.Empty, picture.Size))
                Clipboard.SetImage(picture)
            End Using
        End Sub

        ''' <summary>No scene extents are rendered: the active camera goes back to its start.</summary>
        Public Sub fitAll() Implements IWebStepCtl.fitAll
            If _activeViewport Is Nothing Then Return
            _activeViewport.ModelViewMatrix = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
            _activeViewport.ZoomLevel = 1
        End Sub

        Public Sub pauseRendering() Implements IWebStepCtl.pauseRendering
            RenderingPaused = True
        End Sub

        Public Sub continueRendering() Implements IWebStepCtl.continueRendering
            RenderingPaused = False
            _control.Invalidate()
        End Sub
#End Region

#Region "IImport"
        Public Sub startProgress(text As String, maximum As UInteger) Implements IImport.startProgress
            ProgressText = text
            ProgressMaximum = maximum
            ProgressPosition = 0
        End Sub

        Public Sub stepProgress(position As UInteger) Implements IImport.stepProgress
            ProgressPosition = position
        End Sub

        Public Sub stopProgress() Implements IImport.stopProgress
            ProgressText = Nothing
        End Sub

        Public Function partExists(name As String) As Integer Implements IImport.partExists
            Return If(Parts.ContainsKey(name), 1, 0)
        End Function

        Public Sub createNewPlaceholderPart(name As String, vertexValueCount As UInteger, indexCount As UInteger, partCount As UInteger, bounds As Double()) Implements IImport.createNewPlaceholderPart
            Parts(name) = New WebStepPart With {.Name = name, .Bounds = bounds, .IndexCount = indexCount}
        End Sub

        Public Sub createNewPart3(name As String, vertices As Single(), normals As Single(), texCoords As Single(), vertexValueCount As UInteger, indices As UInteger(), indexCount As UInteger, groupSizes As UInteger(), groupCount As UInteger, colors As Single(), colorCount As UInteger, edgeIndices As UInteger(), edgeIndexCount As UInteger, geometryType As WSGeometryType) Implements IImport.createNewPart3
            Dim part As WebStepPart = Nothing
            If Not Parts.TryGetValue(name, part) Then
                part = New WebStepPart With {.Name = name}
                Parts.Add(name, part)
            End If
            part.GeometryType = geometryType
            part.Vertices = vertices
            part.Normals = normals
            part.Indices = indices
            part.IndexCount = indexCount
            part.GroupSizes = groupSizes
            part.EdgeIndices = edgeIndices
        End Sub

        Public Sub createNewComponent(partName As String, componentName As String, componentType As String, parentName As String, transformation As Double(), material As Double(), materialMode As Integer, materials As Double(), materialCount As UInteger, userData As Object) Implements IImport.createNewComponent
            Components(componentName) = New WebStepComponent With {.Name = componentName, .PartName = partName, .ParentName = parentName, .Transformation = transformation, .Material = material, .Materials = materials}
        End Sub

        Public Sub createNewComponent3(partName As String, componentName As String, componentType As String, parentName As String, transformation As Double(), material As Double(), materialMode As Integer, materials As Double(), featureColors As Double(), materialCount As UInteger, userData As Object, geometryType As WSGeometryType) Implements IImport.createNewComponent3
            createNewComponent(partName, componentName, componentType, parentName, transformation, material, materialMode, materials, materialCount, userData)
        End Sub

        Public Sub commitScene() Implements IImport.commitScene
            CommittedScenes += 1
            _control.Invalidate()
        End Sub
        Public Sub showMeasurement(id As String) Implements IImport.showMeasurement
            Measurements(id) = True
            _control.Invalidate()
        End Sub
        Public Sub hideMeasurement(id As String) Implements IImport.hideMeasurement
            Measurements(id) = False
            _control.Invalidate()
        End Sub
        Public Sub removeMeasurement(id As String) Implements IImport.removeMeasurement
            Measurements.Remove(id)
            _control.Invalidate()
        End Sub
#End Region

#Region "ICF_3dDocument"
        Public Function getComponent(name As String) As ICF_3dComponent Implements ICF_3dDocument.getComponent
            Dim component As WebStepComponent = Nothing
            Components.TryGetValue(name, component)
            Return component
        End Function

        Public Function getSelectedItems() As String() Implements ICF_3dDocument.getSelectedItems
            Return SelectedItems.ToArray()
        End Function

        Public Sub commitChanges() Implements ICF_3dDocument.commitChanges
            _control.Invalidate()
        End Sub

        Public Function createGrid() As ICF_Grid Implements ICF_3dDocument.createGrid
            _nextGridId += 1
            Dim grid As New WebStepGrid(_nextGridId)
            GridsById.Add(_nextGridId, grid)
            Return grid
        End Function

        Public Sub removeGrid(id As Integer) Implements ICF_3dDocument.removeGrid
            GridsById.Remove(id)
        End Sub

        Public Sub deleteComponent(name As String) Implements ICF_3dDocument.deleteComponent
            Components.Remove(name)
        End Sub
#End Region

    End Class

End Namespace
