' Connects a COM-based 3D engine window to this component: it builds and wires the engine control,
' receives the engine's notifications, and turns them into .NET events and Win32 messages posted
' back to the engine window. receiveEvent is the single entry point for notifications and
' dispatches on the event type to viewport activation, selection, point picking, viewport creation
' and model-ready handling. Loading starts in loadModel or reloadModel and finishes only when the
' DocumentOpened notification clears _isLoading, so refresh and refreshViewport draw nothing in
' between. Viewports live in a dictionary keyed by integer index, beside per-viewport position
' arrays in _modelViewMatrices.
Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Desktop.Geometry3D
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Desktop.Common
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Application
Imports WebStep
Imports System.Windows.Forms

Partial Public Class CadFaster3DEngine
    Inherits I3DComponent
    Implements WebStep.ICF_NotificationEvent, WebStep.ICF_Notification

#Region "Win32 declarations"
    Public Declare Function InvalidateRect _
       Lib "User32" ( _
       ByVal hWnd As Int32, _
       ByVal lpRect As IntPtr, _
       ByVal bErase As Boolean) As Boolean

    ''' <summary>
    ''' Passing IntPtr.Zero as the rectangle makes Win32 invalidate the whole client area; with
    ''' bErase False the background is not erased when it is repainted.
    ''' </summary>
    Public Function InvalidateRect(ByVal hWnd As Int32, ByVal bErase As Boolean) As Boolean
        Return InvalidateRect(hWnd, IntPtr.Zero, bErase)
    End Function

    ''' <summary>
    ''' PostMessage only queues the message and returns, so the engine window handles it later on
    ''' its own thread, after the caller has moved on.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Friend Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As UInt32, _
    ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function
#End Region

#Region "Private members"

    Private _leftButtonLogic As WebStep.ICF_MouseButtonLogic
    Private _rightButtonLogic As WebStep.ICF_MouseButtonLogic
    Private _selectMouseLogic As WebStep.ICF_MouseButtonLogic
    Private _extraButtonLogic As WebStep.ICF_MouseButtonLogic

    ''' <summary>
    ''' Chooses which _modelViewMatrices entry StoreViewportPosition and GetCurrentViewportPosition
    ''' use; it is set only through CurrentViewPort.
    ''' </summary>
    Private _currentViewPortIndex As Int32
    ''' <summary>
    ''' Filled in the ViewportCreated branch under the _viewportToBeCreated key; Dictionary.Add
    ''' throws if that key is already present.
    ''' </summary>
    Friend ViewPorts As Dictionary(Of Int32, WebStep.ICF_ViewPort)
    Private _modelIsReady As Boolean

    ''' <summary>
    ''' Each array is read and written at indexes 0 to 2, so it needs at least three elements, and
    ''' the entry must exist before a lookup or a KeyNotFoundException is thrown.
    ''' </summary>
    Private _modelViewMatrices As Dictionary(Of Int32, Double())

    Private _isPickEnabled As Boolean
    ''' <summary>
    ''' Last viewport name posted to the engine window; "" means none is active. Used to skip
    ''' posting the same name twice.
    ''' </summary>
    Private _activeViewportName As String
    ''' <summary>
    ''' True from the start of a load until DocumentOpened arrives.
    ''' </summary>
    Private _isLoading As Boolean
    ''' <summary>
    ''' Makes the first posted message also invalidate the window, once per instance.
    ''' </summary>
    Private _isHostInitialized As Boolean
    ''' <summary>
    ''' Limits loadModel to a single retry after a failure.
    ''' </summary>
    Private _hasRetriedLoad As Boolean
    Private _isUnloaded As Boolean
    Private _selectedIds As Int32()
    Private _modelScale As Double
    Private _sceneOffset As Double

#End Region

#Region "Win32 API Constants"

    ''' <summary>
    ''' Standard Win32 MK_* key-state flags as carried in the wParam of mouse messages.
    ''' </summary>
    Protected Const MK_CONTROL As Int32 = &H8
    Protected Const MK_LBUTTON As Int32 = &H1
    Protected Const MK_MBUTTON As Int32 = &H10
    Protected Const MK_RBUTTON As Int32 = &H2
    Protected Const MK_SHIFT As Int32 = &H4
    Protected Const MK_XBUTTON1 As Int32 = &H20
    Protected Const MK_XBUTTON2 As Int32 = &H40
    Protected Const MK_PICK As Int32 = &H1F40
#End Region

#Region "Encoded values"
    Private Const EncodedText As String = "WlVZW1FYRFtLUUtFSzglICo9WUEYFAAKEwJbBw4JHxwFDg8rEQofAAgACQISH1sIBAw="
    Private Const EncodedData As String = "JKI0HjjZu4QipTEHUUo05J6O410fsF0/DPrOVpeC0mZYUH5LG6wWlj76IoQ8VoSk20fpUC/Ez7UeMD5vGqxPKiu+gy0/H1bVwLfcDvBonT7z14DwyOxlAXydzE1JsOhuPFjZzEcYSXKZ9e+2K6GazdUeiSfmC+tEhzqJGa3AvxU="
    Private _pendingEventId As Int32
#End Region

#Region "Events"
    Public Event viewportEvent As InternalEventHandler
    Private _isEngineReady As Boolean
#End Region

#Region "Properties"

    Public Property Unloaded() As Boolean
        Get
            Return _isUnloaded
        End Get
        Set(ByVal Value As Boolean)
            _isUnloaded = Value
        End Set
    End Property

    Public Property CurrentViewPort() As Int32
        Get
            Return _currentViewPortIndex
        End Get
        Set(ByVal Value As Int32)
            _currentViewPortIndex = Value
        End Set
    End Property

#End Region

#Region "WebStep Events"

    ''' <summary>
    ''' Has no body, so the ByRef outputs keep whatever values the caller passed in.
    ''' </summary>
    Public Sub GetEventData(ByRef eventID As WebStep.WSEventType, ByRef id As String, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) Implements WebStep.ICF_NotificationEvent.[get]
    End Sub

    ''' <summary>
    ''' Always returns 1, whatever the event type, including types no branch handles.
    ''' </summary>
    Public Function receiveEvent(notification As ICF_NotificationEvent) As Integer Implements WebStep.ICF_Notification.receiveEvent
        Dim eventID As WebStep.WSEventType
        Dim id As String = Nothing
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim items As String()

        ' Fills the locals by reference; id is only meaningful for the viewport events.
        notification.get(eventID, id, X, Y, Z)

        Select Case eventID
            Case WSEventType.ActiveViewportChanged
                SetActiveViewport(id)
                Exit Select
            Case WSEventType.DocumentCompletelyOpen
                items = _document.getSelectedItems()
                Me.SetSelection(items)
                Exit Select
            Case WSEventType.MouseLeftButtonDown
                ' The point is passed to ForwardTranslation first, and pointPicked fires only
                ' while picking is enabled, with a new three-element array {X, Y, Z}.
                ForwardTranslation(Me, X, Y, Z)
                If _isPickEnabled = True Then
                    Dim point(2) As Double
                    point(0) = X
                    point(1) = Y
                    point(2) = Z
                    Dim points As Double() = point
                    RaiseEvent pointPicked(points)
                End If
                Exit Select
            Case WSEventType.MouseLeftButtonUp
                Dim hw As IntPtr = _wepstepWindow.getHWND()
                ' &H400 is WM_USER, so this posts WM_USER+3 with both parameters zero.
                Dim Msg As UInt32 = &H400 + 3
                Dim wParam As New IntPtr(0)
                Dim lParam As New IntPtr(0)
                PostMessage(hw, Msg, wParam, lParam)
                Exit Select
            Case WSEventType.DocumentOpened
                ' The document is fetched before the events fire, so handlers can use it;
                ' _isLoading is still True during them, so refresh calls from those handlers draw
                ' nothing.
                _document = _wepstepWindow.getDocument()
                RaiseEvent modelIsReady()
                RaiseEvent windowIsReady()
                modelReady()
                _isLoading = False
                CType(_wepstepControl, BelritroWepStep).TpspiJMrC(False)

                _bridgeObject = Nothing

                BridgeAddin = Nothing
                RaiseEvent readyForUse()
                Exit Select
            Case WSEventType.ViewportCreated
                ' The notification id names the new viewport; it is made active and stored under
                ' _viewportToBeCreated, which has to be set before the engine reports the
                ' creation.
                Dim currentViewport As WebStep.ICF_ViewPort = _wepstepWindow.getViewport(id)
                _wepstepWindow.setActiveViewport(id)
                ViewPorts.Add(_viewportToBeCreated, currentViewport)
                HideAllActors()
                setModelPositionForViewport(_viewportToBeCreated, currentViewport)
                RaiseEvent viewportCreated()
                Exit Select
            Case WSEventType.ViewpointChanged
                Exit Select
        End Select

        ' Releases every runtime-callable-wrapper reference to the notification, for every event
        ' type, so it must not be touched after this line.
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(notification)
        Return 1
    End Function

    ''' <summary>
    ''' Overwrites the first three elements of the current viewport's array in place.
    ''' </summary>
    Private Sub StoreViewportPosition(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Dim i As Int32 = CurrentViewPort
        _modelViewMatrices(i)(0) = x
        _modelViewMatrices(i)(1) = y
        _modelViewMatrices(i)(2) = z
    End Sub
    Private Function GetCurrentViewportPosition() As Double()
        Dim i As Int32 = CurrentViewPort
        Return _modelViewMatrices(i)
    End Function

    Private Function GetViewportPosition(ByVal viewportID As Int32) As Double()
        Return _modelViewMatrices(viewportID)
    End Function

    ''' <summary>
    ''' A non-empty name goes through CInt, so it must be numeric or an InvalidCastException is
    ''' thrown; "3" posts &amp;H402 (WM_USER+2) with wParam 3, and a second call with "3" posts
    ''' nothing. An empty name posts wParam 0, but only if a viewport was active.
    ''' </summary>
    Private Sub SetActiveViewport(ByVal viewportName As String)
        If viewportName <> "" Then
            If viewportName = _activeViewportName Then Return
            _activeViewportName = viewportName
            Dim hw As IntPtr = _wepstepWindow.getHWND()
            Dim Msg As UInt32 = &H402
            Dim wParam As New IntPtr(CInt(viewportName))
            Dim lParam As New IntPtr(0)
            PostMessage(hw, Msg, wParam, lParam)
            ' The first message posted by this instance is followed by one invalidation of the
            ' whole window.
            If Not _isHostInitialized Then
                InvalidateWindow()
                _isHostInitialized = True
            End If
        Else
            If _activeViewportName = "" Then Return
            _activeViewportName = ""
            If viewportName = "" Then
                viewportName = ""
            End If
            Dim hw As IntPtr = _wepstepWindow.getHWND()
            Dim Msg As UInt32 = &H402
            Dim wParam As New IntPtr(0)
            Dim lParam As New IntPtr(0)
            PostMessage(hw, Msg, wParam, lParam)
            If Not _isHostInitialized Then
                InvalidateWindow()
                _isHostInitialized = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing or an empty array clears _selectedIds; otherwise each id is converted with CInt, so
    ''' {"12","40"} becomes {12, 40}, and a non-numeric id throws before any message is posted. Both
    ''' branches post &amp;H40D with zero parameters, so the ids are kept only in _selectedIds.
    ''' </summary>
    Private Sub SetSelection(ByVal items As String())
        If items Is Nothing OrElse items.Length = 0 Then
            _selectedIds = Nothing
            Dim hw As IntPtr = _wepstepWindow.getHWND()
            Dim Msg As UInt32 = &H40D
            Dim wParam As New IntPtr(0)
            Dim lParam As New IntPtr(0)
            PostMessage(hw, Msg, wParam, lParam)
            If Not _isHostInitialized Then
                InvalidateWindow()
                _isHostInitialized = True
            End If
        Else
            _selectedIds = New Int32(items.Length - 1) {}
            For i As Int32 = 0 To items.Length - 1
                _selectedIds(i) = CInt(items(i))
            Next
            Dim hw As IntPtr = _wepstepWindow.getHWND()
            Dim Msg As UInt32 = &H40D
            Dim wParam As New IntPtr(0)
            Dim lParam As New IntPtr(0)
            PostMessage(hw, Msg, wParam, lParam)
            If Not _isHostInitialized Then
                InvalidateWindow()
                _isHostInitialized = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' ToInt32 throws an OverflowException if the handle value does not fit in 32 bits.
    ''' </summary>
    Private Sub InvalidateWindow()
        Dim hw As IntPtr = _wepstepWindow.getHWND()
        InvalidateRect(hw.ToInt32(), False)
    End Sub

#End Region

#Region "Model"

    ''' <summary>
    ''' Does nothing while the engine is ready or Unloaded is set. The control is created and bound
    ''' to this instance before its window, handle, viewports, window settings and bridge are set
    ''' up. After a first failure it lets pending finalizers run, collects, and calls itself once
    ''' more; a second failure is rethrown to the caller.
    ''' </summary>
    Public Function loadModel(ByVal numberOfViewports As Int32) As Boolean
        If Not _isEngineReady Then
            If Not Unloaded Then
                _isLoading = True
                _sceneOffset = 0
                hunnm6iMT()
                Try
                    createWebStep()
                    CType(_wepstepControl, BelritroWepStep).bktYitxmJ(Me)
                    _wepstepWindow = CType(_wepstepControl, BelritroWepStep).getThis()
                    _quickStepHandle = _wepstepControl.Handle
                    createViewPorts(numberOfViewports, True)
                    ConfigureWindow()
                    InitializeBridge()
                    _hasRetriedLoad = False
                Catch ex As Exception
                    If Not _hasRetriedLoad Then
                        _hasRetriedLoad = True
                        ' Running pending finalizers before the collection lets finalizers left by
                        ' the failed attempt run before the retry starts.
                        GC.WaitForPendingFinalizers()
                        GC.Collect()
                        loadModel(numberOfViewports)
                    Else
                        Throw ex
                    End If
                    _hasRetriedLoad = False
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs the same steps as loadModel but without the retry, so any exception goes straight to
    ''' the caller.
    ''' </summary>
    Public Function reloadModel(ByVal numberOfViewports As Int32) As Boolean
        If Not _isEngineReady Then
            If Not Unloaded Then
                _isLoading = True
                _sceneOffset = 0
                hunnm6iMT()
                createWebStep()
                CType(_wepstepControl, BelritroWepStep).bktYitxmJ(Me)
                _wepstepWindow = CType(_wepstepControl, BelritroWepStep).getThis()
                _quickStepHandle = _wepstepControl.Handle
                createViewPorts(numberOfViewports, True)
                ConfigureWindow()
                InitializeBridge()
            End If
        End If
    End Function

    Public Sub InvalidateAll()
        InvalidateWindow()
    End Sub

    ''' <summary>
    ''' Draws one frame in each viewport, in dictionary key order.
    ''' </summary>
    Public Sub refresh()
        If Not _isLoading Then
            For Each viewportKey As Int32 In ViewPorts.Keys
                ViewPorts(viewportKey).drawOneFrame()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike refreshViewport, draws even while loading; the key must exist in ViewPorts.
    ''' </summary>
    Friend Sub DrawViewport(ByVal viewport As Int32)
        ViewPorts(viewport).drawOneFrame()
    End Sub

    Public Sub refreshViewport(ByVal viewport As Int32)
        If Not _isLoading Then
            ViewPorts(viewport).drawOneFrame()
        End If
    End Sub

    Public Sub fitAll()
    End Sub

    Public Sub fitViewport(ByVal viewport As Int32)
    End Sub

    ''' <summary>
    ''' Fetches the document from the window on every call, commits it, then releases that wrapper
    ''' reference; the _document field is not used here.
    ''' </summary>
    Public Sub CommitAllChanges()
        Dim document As WebStep.ICF_3dDocument = _wepstepWindow.getDocument()
        document.commitChanges()
        Marshal.ReleaseComObject(document)
    End Sub

#End Region
End Class
