' Wraps a WebStep viewer control as a 3D component and handles its notifications in receiveEvent,
' which reads each event's id, geometry type, item id and coordinates through get2 and dispatches
' on the event number. Window commands and selection changes are forwarded to the control's window
' with PostMessage, followed by a repaint request that _isRefreshPending limits to one outstanding
' invalidation. Per-viewport state lives in collections indexed by viewport: rotation center
' points, and offsets that are added to reported coordinates before they leave the class.
' ViewportCreated files the new viewport under _viewportToBeCreated, so that field has to be set
' before the control reports the creation.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports WebStep

''' <summary>
''' 3D component based on the WebStep viewer control.
''' </summary>
Partial Public Class CadFaster3DEngine
    Implements I3DComponent, ICF_NotificationEvent, ICF_Notification

    <DllImport("User32", EntryPoint:="InvalidateRect", CharSet:=CharSet.Ansi, ExactSpelling:=True,
        SetLastError:=True)>
    Public Shared Function InvalidateRect(ByVal hWnd As Int32, ByVal lpRect As IntPtr,
        ByVal bErase As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' PostMessage queues the message and returns at once, so the control handles the 1026, 1027
    ''' and 1037 messages later on its own thread of message processing.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="PostMessage", SetLastError:=True)>
    Friend Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal msg As UInteger,
        ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Passing IntPtr.Zero as the rectangle makes Win32 invalidate the whole client area of the
    ''' window.
    ''' </summary>
    Public Function InvalidateRect(ByVal hWnd As Int32, ByVal bErase As Boolean) As Boolean
        Return InvalidateRect(hWnd, IntPtr.Zero, bErase)
    End Function

#Region " WEPSTEP MICROSERVER - PICKING (VISUALISIERUNG) "

    ''' <summary>
    ''' Represents the palette.
    ''' </summary>
    Protected Friend WithEvents _hostPalette As palette3DBase

    Private _referenceGeometry As ReferenceGeometry3D

#Region " WEPSTEP"

    Friend WithEvents _wepstepWindow As IWebStepCtl

    ''' <summary>
    ''' WebStep Extern
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents _wepstepControl As Control

    ''' <summary>
    ''' Represents the scene. Contains all entities, cameras and viewpoints.
    ''' </summary>
    Protected _document As ICF_3dDocument

    ''' <summary>
    ''' Set to Nothing together with _bridgeObject when DocumentOpened arrives.
    ''' </summary>
    Friend BridgeAddin As IWebStepBridgeAddin

#End Region

#Region " OTHER"

    Private WithEvents _bridgeObject As CadFasterBridge

    Private _defaultMouseLogic As ICF_MouseButtonLogic
    Private _panMouseLogic As ICF_MouseButtonLogic
    Private _middleButtonLogic As ICF_MouseButtonLogic
    Private _extraButton1Logic As ICF_MouseButtonLogic
    Private _areaSelectionMouseLogic As ICF_MouseButtonLogic
    Private _mouseButtonLogic As ICF_MouseButtonLogic
    Private _clippingEditMouseButtonLogic As ICF_MouseButtonLogic
    Private _measureMouseLogic As ICF_MouseButtonLogic
    Private _cameraMouseLogic As ICF_MouseButtonLogic

#End Region

    ''' <summary>
    ''' Current Viewport
    ''' </summary>
    ''' <remarks></remarks>
    Private _viewportIndex As Integer

    ''' <summary>
    ''' Viewports by ID
    ''' </summary>
    ''' <remarks></remarks>
    Friend _viewPorts As Dictionary(Of Integer, ICF_ViewPort)

    Protected _cameras As Dictionary(Of Integer, BelritroCamera)

    Private _isCustomCamera As Boolean

    ''' <summary>
    ''' Each entry must hold at least three elements, because StoreViewportPoint writes indices 0 to
    ''' 2; a missing key for the current viewport throws KeyNotFoundException.
    ''' </summary>
    Private _rotationCenterPoints As Dictionary(Of Integer, Double())

    ''' <summary>
    ''' When True, event 1 raises pointPicked with the offset-adjusted coordinate in addition to
    ''' storing the rotation center.
    ''' </summary>
    Private _isPicking As Boolean

    ''' <summary>
    ''' Holds the last command that was forwarded, so a repeated identical command is not posted
    ''' again; an empty value means nothing is pending.
    ''' </summary>
    Private _lastCommand As String

    ''' <summary>
    ''' A id for new ViewPort
    ''' </summary>
    ''' <remarks></remarks>
    Protected _viewportToBeCreated As Int32

    Protected _quickStepHandle As IntPtr

#Region "Various Properties"

    Private _isCameraStored As Boolean
    ''' <summary>
    ''' Set after each InvalidateWindow call in this class, so that several events arriving before
    ''' the next paint cause only one invalidation.
    ''' </summary>
    Friend _isRefreshPending As Boolean
    Private _hasRetried As Boolean
    Private _eventCounter As Integer
    Private _unloaded As Boolean
    Private _inCache As Boolean
    ''' <summary>
    ''' Runs parallel to the ids from getSelectedItems; an id that does not resolve leaves its slot
    ''' at 0.
    ''' </summary>
    Private _selectedIndices As Integer()

#End Region

    ''' <summary>
    ''' Current mouse mode
    ''' </summary>
    ''' <remarks></remarks>
    Private _mouseMode As MouseModeType

    Private _baseViewRadius As Double
    Private _cameraDistance As Double

    ''' <summary>
    ''' Indexed by the result of getCurrentViewport, so it needs an element for every viewport index
    ''' in use, or events 1 and 8 throw IndexOutOfRangeException.
    ''' </summary>
    Private _viewportOffsets As Vector3()

#Region " ADDON STUFF "

    ''' <summary>
    ''' Standard Win32 key-state bits carried in the wParam of mouse messages.
    ''' </summary>
    Protected Const MK_CONTROL As Integer = &H8
    Protected Const MK_LBUTTON As Integer = &H1
    Protected Const MK_MBUTTON As Integer = &H10
    Protected Const MK_RBUTTON As Integer = &H2
    Protected Const MK_SHIFT As Integer = &H4
    Protected Const MK_XBUTTON1 As Integer = &H20
    Protected Const MK_XBUTTON2 As Integer = &H40
    Protected Const MK_PICK As Integer = 8000

    Private _clippingPlaneActive As Boolean
    Private _isClippingEditing As Boolean

    ''' <summary>
    ''' Filled by event 9 with the raw coordinates, without adding any viewport offset.
    ''' </summary>
    Private _hoverPoint As Double()
    ''' <summary>
    ''' Filled by event 8 with the viewport offset already added, e.g. X=2 with mX=5 gives 7.
    ''' </summary>
    Private _lastMousePoint As Double()

    Private _nodeIndexMap As Dictionary(Of Integer, Dictionary(Of Geometry3DNodeBase, Integer))
    Private _groupMembers As Dictionary(Of String, HashSet(Of String))

    Private _idAliases As Dictionary(Of String, String)

    Private _grids As Dictionary(Of Integer, ICF_Grid)
    Private _actors As HashSet(Of ActorBase)

#End Region

    Private _actorOffsets As Dictionary(Of Integer, Vector3)
    Private _lastWheelDelta As Integer

    Private _isDisposed As Boolean

    Public Property Unloaded As Boolean
        Get
            Return _unloaded
        End Get
        Set(value As Boolean)
            _unloaded = value
        End Set
    End Property

    Public Property CurrentViewPort As Integer
        Get
            Return _viewportIndex
        End Get
        Set(value As Integer)
            _viewportIndex = value
        End Set
    End Property

    Public Property InCache As Boolean
        Get
            Return _inCache
        End Get
        Set(value As Boolean)
            _inCache = value
        End Set
    End Property

#Region "WSINTERPROC INCOMING"

    ''' <summary>
    ''' WSINTERPROC RECEIVE EVENTS
    ''' </summary>
    ''' <param name="eventID"></param>
    ''' <param name="id"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="Z"></param>
    ''' <remarks></remarks>
    Public Sub ReadEvent(ByRef eventID As WSEventType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) Implements ICF_NotificationEvent.[get]
    End Sub


    ''' <summary>
    ''' INPUT
    ''' </summary>
    ''' <param name="eventID"></param>
    ''' <param name="itemType"></param>
    ''' <param name="id"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="Z"></param>
    ''' <remarks></remarks>
    Public Sub ReadGeometryEvent(ByRef eventID As WSEventType, ByRef itemType As WSGeometryType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) Implements ICF_NotificationEvent.get2
    End Sub

    ''' <summary>
    ''' Receive
    ''' </summary>
    ''' <param name="notification"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function receiveEvent(ByVal notification As ICF_NotificationEvent) As Integer Implements ICF_Notification.receiveEvent

        Dim eventID As WSEventType

        Dim id As String = Nothing, X As Double, Y As Double, Z As Double

        Dim itemType As WSGeometryType = Nothing

        ' get2 fills every ByRef local, so the values used in the cases below all come from this
        ' single call.
        notification.get2(eventID, itemType, id, X, Y, Z)

        Select Case eventID

            ' Events 2 and 11 both pass the item id to ApplyWindowCommand; events 10, 5 and any
            ' unlisted id fall through with no action.
            Case 2
                ApplyWindowCommand(id)

            Case 6

                Dim selectedItems() As String

                selectedItems = _document.getSelectedItems()
                UpdateSelectedItems(selectedItems)

            Case 1

                ' The raw point becomes the rotation center first; only the pick result gets the
                ' offset, e.g. X=1 with mX=10 stores 1 but raises 11.
                StoreViewportPoint(X, Y, Z)

                If _isPicking Then

                    Dim viewport As Integer = getCurrentViewport()
                    Dim point As Double() = New Double() {X + _viewportOffsets(viewport).mX, Y + _viewportOffsets(viewport).mY, Z + _viewportOffsets(viewport).mZ}

                    RaiseEvent pointPicked(point)

                End If

            Case 11
                ApplyWindowCommand(id)

            Case 10

            Case 9
                _hoverPoint(0) = X
                _hoverPoint(1) = Y
                _hoverPoint(2) = Z

            Case 8

                Dim viewport As Integer = getCurrentViewport()
                _lastMousePoint(0) = X + _viewportOffsets(viewport).mX
                _lastMousePoint(1) = Y + _viewportOffsets(viewport).mY
                _lastMousePoint(2) = Z + _viewportOffsets(viewport).mZ

            Case 12
                HandleGridEvent(id)

            Case 0
                ' Event 0 only posts message 1027 back to the control's own window, leaving the
                ' handling to its message loop.
                PostMessage(_wepstepWindow.getHWND(), 1027UI, New IntPtr(0), New IntPtr(0))

            Case WSEventType.DocumentOpened

                ' The document is fetched again for every opened model before the ready events are
                ' raised, so handlers can use _document.
                _document = GetWebStepDocument(_wepstepWindow)

                RaiseEvent modelIsReady()
                RaiseEvent windowIsReady()

                modelReady()
                _isCameraStored = False
                CType(_wepstepControl, BelritroWepStep).SetPaintSuppressed(False)
                _bridgeObject = Nothing
                BridgeAddin = Nothing

                RaiseEvent readyForUse()

            Case WSEventType.ViewportCreated

                Dim newViewport As ICF_ViewPort = _wepstepWindow.getViewport(id)
                _wepstepWindow.setActiveViewport(id)
                ' Dictionary.Add throws ArgumentException if _viewportToBeCreated is already a
                ' key, so each creation needs a fresh id.
                _viewPorts.Add(_viewportToBeCreated, newViewport)
                UpdateViewports()
                ' Runs after UpdateViewports, so the new viewport is already registered when its
                ' model position is set.
                setModelPositionForViewport(_viewportToBeCreated, newViewport)

                RaiseEvent viewportCreated()

            Case 5

            Case Else

        End Select

        ' Releases the runtime callable wrapper for the notification, so the object must not be
        ' touched after this point.
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(notification)
        Return 1
    End Function

    ''' <summary>
    ''' Keeps the point as reported, without the viewport offset that the pick path adds.
    ''' </summary>
    Private Sub StoreViewportPoint(x As Double, y As Double, z As Double)

        Dim act As Integer

        act = getCurrentViewport()

        _rotationCenterPoints(act)(0) = x
        _rotationCenterPoints(act)(1) = y
        _rotationCenterPoints(act)(2) = z

    End Sub

    ''' <summary>
    ''' Returns the stored array itself rather than a copy, so writing to the result changes the
    ''' saved rotation center.
    ''' </summary>
    Private Function GetCurrentViewportPoints() As Double()
        Dim vpNow As Integer

        vpNow = getCurrentViewport()

        Return _rotationCenterPoints(vpNow)

    End Function

    Private Function GetViewportPoints(ByVal indexActViewPort As Integer) As Double()
        Return _rotationCenterPoints(indexActViewPort)
    End Function

    ''' <summary>
    ''' Posts a viewport id only when the command changes. Non-empty commands that match
    ''' _lastCommand, or fail to resolve, are ignored. An empty command after a non-empty one clears
    ''' _lastCommand and posts the id from string resource 136. A second empty command does nothing.
    ''' </summary>
    Private Sub ApplyWindowCommand(ByVal command As String)

        If command = "" Then

            If _lastCommand <> "" Then

                _lastCommand = ""

                If command = "" Then
                    command = ResourceStrings.StringLookup.GetString(136)
                End If

                ' CInt turns the resource text into the integer carried in wParam.
                PostMessage(_wepstepWindow.getHWND(), 1026UI, New IntPtr(CInt(command)), New IntPtr(0))

                ' While _isRefreshPending stays set, InvalidateWindow is not called again; the
                ' control's next paint (BelritroWepStep, WM_PAINT) clears the flag.
                If Not _isRefreshPending Then
                    InvalidateWindow()
                    _isRefreshPending = True
                End If

            End If

        ElseIf command <> _lastCommand Then

            Dim viewportId As Integer = 0

            ' _lastCommand is updated only on a successful lookup, so an unresolved command can be
            ' tried again later.
            If TryResolveViewportId(command, viewportId) Then

                _lastCommand = command

                PostMessage(_wepstepWindow.getHWND(), 1026UI, New IntPtr(viewportId), New IntPtr(0))

                If Not _isRefreshPending Then
                    InvalidateWindow()
                    _isRefreshPending = True
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Takes over the selected items of the document.
    ''' </summary>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Private Sub UpdateSelectedItems(ByVal id As String())

        Dim count, idx As Integer

        If id IsNot Nothing AndAlso id.Length > 0 Then

            ' ReDim without Preserve allocates a fresh zeroed array sized to the new selection,
            ' dropping the previous indices.
            ReDim _selectedIndices(id.Length - 1)

            count = id.Length - 1
            idx = 0

            While idx <= count

                Dim index As Integer = 0

                If TryResolveViewportId(id(idx), index) Then
                    _selectedIndices(idx) = index
                End If

                idx += 1

            End While

            ' Message 1037 is posted in both branches, so the control is told about the change
            ' whether the selection grew or was cleared.
            PostMessage(_wepstepWindow.getHWND(), 1037UI, New IntPtr(0), New IntPtr(0))

            If Not _isRefreshPending Then
                InvalidateWindow()
                _isRefreshPending = True
            End If

        Else
            ' An empty or missing selection is stored as Nothing rather than as an empty array.
            _selectedIndices = Nothing

            PostMessage(_wepstepWindow.getHWND(), 1037UI, New IntPtr(0), New IntPtr(0))

            If Not _isRefreshPending Then
                InvalidateWindow()
                _isRefreshPending = True
            End If

        End If

    End Sub

#End Region

#End Region

End Class
