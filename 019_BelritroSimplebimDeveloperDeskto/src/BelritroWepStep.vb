' Hosts the WebStep ActiveX viewer and routes its window messages to a CadFaster3DEngine. Attach
' stores the engine and registers the control as an application message filter, and Detach undoes
' both; while no engine is attached, WndProc hands every message straight to the base control.
' When attached, WndProc passes mouse, key and paint messages to the base control and raises
' engine callbacks before or after it. Some of that work is deferred by posting private messages
' above WM_USER back to the control's own handle. A paint-suppressed flag, shared by WndProc,
' PreFilterMessage and the engine, skips painting while some callbacks run, and mouse positions
' are mapped to a viewport index from the engine's viewport count.
Imports System.Drawing
Imports System.Windows.Forms
Public Class BelritroWepStep
    Inherits AxWebStep4DirectX.AxWebStepCtlX
    Implements IMessageFilter
    Private _engine As CadFaster3DEngine
    ''' <summary>
    ''' Last mouse position in client coordinates. WM_MOUSEMOVE updates it only when the position
    ''' actually changed, and WrapCursorHorizontally reads it.
    ''' </summary>
    Friend _cursorX As Integer
    Friend _cursorY As Integer
    ''' <summary>
    ''' While True, WM_PAINT and WM_NCPAINT return without reaching the base control, and
    ''' PreFilterMessage lets every message through untouched.
    ''' </summary>
    Private _paintSuppressed As Boolean
    Private _dontPaintAreaSelection As Boolean
    Private _detached As Boolean
    Private _raisePaintsEvent As Boolean
    Private _paintEventCounter As Integer
    ''' <summary>
    ''' Viewport index under the cursor, recomputed on every WM_MOUSEMOVE even when the position is
    ''' unchanged.
    ''' </summary>
    Private _lastViewport As Integer

    Friend Declare Function PostMessage Lib "user32.dll" _
       Alias "PostMessage" (ByVal outhWnd As _
       IntPtr, ByVal msg As System.UInt32, ByVal wParam As _
       IntPtr, ByVal lParam As IntPtr) As Boolean

    Friend Declare Function SetCursorPos Lib "user32.dll" _
      (ByVal outx As Integer, ByVal outy As Integer) As Long

    Friend Function IsPaintSuppressed() As Boolean
        Return _paintSuppressed
    End Function

    Friend Sub SetPaintSuppressed(ByVal value As Boolean)
        _paintSuppressed = value
    End Sub

    Public Property DontPaintAreaSelection As Boolean
        Get
            Return _dontPaintAreaSelection
        End Get
        Set(ByVal value As Boolean)
            _dontPaintAreaSelection = value
        End Set
    End Property

    Public Property RaisePaintsEvent() As Boolean
        Get
            Return _raisePaintsEvent
        End Get
        Set(ByVal value As Boolean)
            ' Enabling restarts the counter at zero; disabling leaves its value as it was.
            If value Then
                _paintEventCounter = 0
            End If
            _raisePaintsEvent = value
        End Set
    End Property

    Friend Sub Detach()
        _engine = Nothing
        ' Set before the filter is removed so that any message still dispatched goes only to the
        ' base control instead of reaching a Nothing engine.
        _detached = True
        Application.RemoveMessageFilter(Me)
    End Sub

    ''' <summary>
    ''' Registering as a message filter makes PreFilterMessage see every message the application's
    ''' message loop dispatches, not only this control's.
    ''' </summary>
    Friend Sub Attach(ByVal engine As CadFaster3DEngine)
        _engine = engine
        Application.AddMessageFilter(Me)
    End Sub

    ''' <summary>
    ''' &amp;H401 is WM_USER + 1. Posting it queues the message, so the stream is opened later by
    ''' the &amp;H401 case in WndProc rather than inside this call.
    ''' </summary>
    Friend Sub PostUserMessage()
        Dim userMessage As UInteger = &H401UI
        PostMessage(MyBase.Handle, userMessage, New IntPtr(0), New IntPtr(0))
    End Sub

    ''' <summary>
    ''' Shifting left 16 and then arithmetically right 16 sign-extends the low word. For example,
    ''' &amp;H0010FFF6 becomes &amp;HFFF60000 and then -10.
    ''' </summary>
    Private Function LowWordOf(ByRef value As Integer) As Integer
        Return (value << 16) >> 16
    End Function

    Public Function GetLowWord(ByRef pudtValue As System.IntPtr) As Integer
        Return LowWordOf(pudtValue.ToInt32)
    End Function

    Public Function GetHighWord(ByRef pudtValue As System.IntPtr) As Integer
        Return HighWordOf(pudtValue.ToInt32)
    End Function

    ''' <summary>
    ''' Keeps the upper 16 bits and integer-divides by 65536 to move them into the low word.
    ''' </summary>
    Public Function HiWord(ByVal DWord As Long) As Integer
        Return (DWord And &HFFFF0000) \ &H10000
    End Function

    Private Function HighWordOf(ByRef value As Integer) As Integer
        Dim result As Integer
        If (value And &H80000000) = &H80000000 Then
            ' With the sign bit set, the arithmetic shift keeps the sign. For example, &HFFFE0010
            ' gives -2. A coordinate above or left of the window therefore arrives as a
            ' negative value.
            result = value >> 16
        Else
            ' With the sign bit clear, masking and dividing by 65536 gives the upper word as a
            ' value from 0 to 32767.
            result = (value And &HFFFF0000) \ &H10000
        End If
        Return result
    End Function

    ''' <summary>
    ''' Nudges the real cursor one pixel so it stays in the control. At the right edge it moves
    ''' left; anywhere else it moves right. For example, with X 0 and width 800, a stored X of 800
    ''' moves the cursor to screen x - 1.
    ''' </summary>
    Friend Sub WrapCursorHorizontally()
        Dim screenPoint As Point
        screenPoint = New Point(_cursorX, _cursorY)
        ' SetCursorPos works in screen coordinates, so the stored client point is converted first.
        screenPoint = PointToScreen(screenPoint)
        Dim displayRect As Rectangle = Me.DisplayRectangle
        If _cursorX = displayRect.X + displayRect.Width Then
            SetCursorPos(screenPoint.X - 1, screenPoint.Y)
        Else
            SetCursorPos(screenPoint.X + 1, screenPoint.Y)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Only Detach sets this flag. From then on, and before Attach, every message goes only to
        ' the base control.
        If _detached OrElse _engine Is Nothing Then
            MyBase.WndProc(m)
            Exit Sub
        End If

        ' Any exception from an engine callback ends handling of that message and is traced. The
        ' base WndProc is skipped if the throw comes before it.
        Try
            Select Case m.Msg
                Case &HF 'WM_PAINT
                    If IsPaintSuppressed() Then
                        Return
                    End If
                    If DontPaintAreaSelection Then
                        Return
                    End If
                    MyBase.WndProc(m)
                    _engine._isRefreshPending = False

                ' The background erase is swallowed; neither the base control nor the engine sees
                ' it.
                Case &H14 'WM_ERASEBKGND

                Case &H85 'WM_NCPAINT
                    If IsPaintSuppressed() Then
                        Return
                    End If
                    If DontPaintAreaSelection Then
                        Return
                    End If
                    MyBase.WndProc(m)

                Case &H100 'WM_KEYDOWN
                    MyBase.WndProc(m)
                    ' The key is handed to the base control first, and the engine learns of it
                    ' only when the posted &H407 is processed later.
                    PostMessage(MyBase.Handle, &H407, m.WParam, m.LParam)

                Case &H101 'WM_KEYUP
                    MyBase.WndProc(m)
                    PostMessage(Me.Handle, &H408, m.WParam, m.LParam)

                Case &H200 'WM_MOUSEMOVE
                    Dim mouseMoved As Boolean = False
                    Dim x As Integer = GetLowWord(m.LParam)
                    Dim y As Integer = GetHighWord(m.LParam)
                    _lastViewport = GetCurrentViewport(x, y)
                    ' This distance is zero only when both coordinates are unchanged. For example,
                    ' moving from (10,10) to (13,14) gives 5, while a repeated move to the same
                    ' point gives 0 and raises nothing.
                    Dim dX As Double = Math.Sqrt((x - _cursorX) ^ 2 + (y - _cursorY) ^ 2)
                    If dX <> 0 Then
                        _cursorX = x
                        _cursorY = y
                        _engine.RaiseMouseMoveBefore()
                        mouseMoved = True
                    End If

                    MyBase.WndProc(m)

                    If mouseMoved Then
                        ' Queued after the base control has handled the move, so the engine's
                        ' OnMouseMove runs after the viewer has seen the new position.
                        PostMessage(Me.Handle, &H406, New IntPtr(0), New IntPtr(0))
                    End If

                Case &H201 'WM_LBUTTONDOWN
                    ' The engine is called both before and after the base control handles the
                    ' press.
                    _engine.CaptureViewportAndRaiseLeftMouseDown()
                    MyBase.WndProc(m)
                    _engine.RaiseLeftMouseButtonDownAfter()

                Case &H202 'WM_LBUTTONUP
                    MyBase.WndProc(m)
                    _engine.RefreshAndRaiseLeftMouseButtonUp()

                Case &H203 'WM_LBUTTONDBLCLK
                    ' A double click goes only to the engine; the base control never receives it.
                    _engine.RaiseDoubleClick()

                Case &H204 'WM_RBUTTONDOWN
                    ' The flag is raised only for the duration of the engine callback, so paint
                    ' messages dispatched during it are skipped. It is lowered again before the
                    ' base control handles the button.
                    _paintSuppressed = True
                    _engine.RaiseRightMouseButtonDown()
                    _paintSuppressed = False
                    MyBase.WndProc(m)

                Case &H205 'WM_RBUTTONUP
                    MyBase.WndProc(m)
                    _engine.RaiseRightMouseButtonUp()

                Case &H207 'WM_MBUTTONDOWN
                    _engine.RaiseMiddleMouseButtonDown()
                    MyBase.WndProc(m)

                Case &H208 'WM_MBUTTONUP
                    ' Suppression is cleared before the base control handles the release, so the
                    ' viewport realignment afterwards can repaint.
                    SetPaintSuppressed(False)
                    MyBase.WndProc(m)
                    _engine.RaiseMiddleMouseButtonUp()
                    _engine.AlignCurrentViewport()

                Case &H20A 'WM_MOUSEWHEEL
                    _paintSuppressed = True
                    _engine.RaiseMouseWheel()
                    _paintSuppressed = False
                    MyBase.WndProc(m)

                Case &H401
                    ' Runs when PostUserMessage's queued message arrives; 3216 is a key into the
                    ' resource string table.
                    _engine._wepstepWindow.openStream(_engine.BridgeAddin, ResourceStrings.StringLookup.GetString(3216))
                    MyBase.WndProc(m)

                Case &H402
                    _engine.RaiseHotTrack(m.WParam.ToInt32)

                Case &H403
                    _engine.RaiseRightMouseButtonDown()

                Case &H404
                    _engine.CaptureViewportAndRaiseLeftMouseDown()

                Case &H405
                    _engine.RefreshAndRaiseLeftMouseButtonUp()
                    ' Besides raising the left-button-up callback, this message also ends any
                    ' paint suppression still in effect.
                    If IsPaintSuppressed() Then SetPaintSuppressed(False)

                Case &H406
                    _engine.OnMouseMove()

                Case &H407
                    _engine.RaiseKeyDown(m.WParam.ToInt32)

                Case &H408
                    _engine.RaiseKeyUp(m.WParam.ToInt32)

                ' Received and deliberately consumed without any action.
                Case &H409

                Case &H40A
                    _engine.RaiseMiddleMouseButtonUp()

                Case &H40B
                    _engine.RaiseUserCommand()

                Case &H40D
                    _engine.RaiseAreaSelection()

                Case &H40E
                    ' wParam carries the viewport index to draw.
                    _engine.DrawViewportAt(m.WParam.ToInt32)

                Case &H410
                    _engine.RaiseRightMouseButtonUp()

                Case &H411
                    _engine.RaiseMiddleMouseButtonDown()

                Case Else
                    MyBase.WndProc(m)
            End Select
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Only mouse-wheel messages are handled, and only while the control can take focus. Returning
    ''' True removes the message from the queue entirely; returning False lets it go on to its
    ''' target. The wheel position in lParam is in screen coordinates, which is why every rectangle
    ''' is converted to screen coordinates before testing.
    ''' </summary>
    Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage

        Dim m_RightMouseButtonDown As Boolean = False
        Dim x As Integer
        Dim y As Integer

        If IsPaintSuppressed() Then
            Return False
        End If

        If m.Msg = &H20A AndAlso CanFocus Then 'WM_MOUSEWHEEL

            ' The X,Y coordinates of the wheel event.
            x = GetLowWord(m.LParam)
            y = GetHighWord(m.LParam)

            ' Get the form that would get focus if clicked.
            Dim suggestedForm As Form = Form.ActiveForm

            ' Get the form that holds this control.
            Dim currentForm As Form = Me.FindForm()

            ' Gives focus by default.
            m_RightMouseButtonDown = True

            If suggestedForm IsNot Nothing AndAlso currentForm IsNot Nothing Then
                If suggestedForm.Equals(currentForm) Then
                    ' Get the active control of the active form.
                    Dim activeControl As System.Windows.Forms.Control = _
                       FindFocusedControl(suggestedForm.ActiveControl)

                    If activeControl IsNot Nothing AndAlso Not activeControl.Equals(Me) Then
                        Dim activeRectangle As Rectangle = activeControl.RectangleToScreen(activeControl.DisplayRectangle)
                        ' Another focused control on the same form whose screen area overlaps this
                        ' one and lies under the cursor takes precedence, so the message is
                        ' dropped here.
                        If activeRectangle.IntersectsWith(RectangleToScreen(Me.DisplayRectangle)) AndAlso activeRectangle.Contains(x, y) Then
                            m_RightMouseButtonDown = False
                        End If
                    End If
                ElseIf suggestedForm.Modal Then
                    ' An active modal form from elsewhere blocks the wheel for this control.
                    m_RightMouseButtonDown = False
                Else
                    Dim formRectangle As Rectangle = suggestedForm.DisplayRectangle
                    If formRectangle.IntersectsWith(Me.DisplayRectangle) AndAlso suggestedForm.RectangleToScreen(formRectangle).Contains(x, y) Then
                        m_RightMouseButtonDown = False
                    End If
                End If
            End If

            If m_RightMouseButtonDown Then
                ' Focus is taken only when the cursor is over this control; the message itself is
                ' always passed on.
                If RectangleToScreen(Me.DisplayRectangle).Contains(x, y) Then
                    If Not Me.Focused Then
                        Me.Focus()
                    End If
                End If
                Return False
            Else
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Walks down nested containers through their ActiveControl until it reaches a control that is
    ''' not a container. It returns Nothing if the input is Nothing or if some container has no
    ''' active control.
    ''' </summary>
    Public Function FindFocusedControl(ByVal control As System.Windows.Forms.Control) As System.Windows.Forms.Control
        Dim container As System.Windows.Forms.IContainerControl = TryCast(control, IContainerControl)

        While (Not container Is Nothing)
            control = container.ActiveControl
            container = TryCast(control, IContainerControl)
        End While

        Return control
    End Function

    Public Function GetCurrentViewport(ByVal coord_X As Integer, ByVal Coord_Y As Integer) As Integer

        Dim RectToPaint As Rectangle
        RectToPaint = Me.DisplayRectangle

        ' Layouts by viewport count: 1 is one pane; 2 is left and right halves; 3 is the left
        ' two-thirds as 0 with the right third split top 1 and bottom 2; 4 is quadrants 0 and 1 on
        ' top with 2 and 3 below; 9 is a 3x3 grid numbered row by row; 10 is the left half as 0
        ' with a 3x3 grid 1 to 9 on the right. Any other count, or a point to the right of or
        ' below the rectangle in the 9 and 10 layouts, leaves the default result of 0.
        Select Case _engine._viewPorts.Count

            Case 1

                GetCurrentViewport = 0

            Case 2

                If coord_X < RectToPaint.Width / 2 Then
                    GetCurrentViewport = 0
                Else
                    GetCurrentViewport = 1
                End If

            Case 3

                If coord_X < 2 * (RectToPaint.Width / 3) Then
                    GetCurrentViewport = 0
                Else
                    If Coord_Y < RectToPaint.Height / 2 Then
                        GetCurrentViewport = 1
                    Else
                        GetCurrentViewport = 2
                    End If
                End If

            Case 4

                If coord_X < RectToPaint.Width / 2 Then
                    If Coord_Y < RectToPaint.Height / 2 Then
                        GetCurrentViewport = 0
                    Else
                        GetCurrentViewport = 2
                    End If
                Else
                    If Coord_Y < RectToPaint.Height / 2 Then
                        GetCurrentViewport = 1
                    Else
                        GetCurrentViewport = 3
                    End If
                End If

            Case 9

                If (Coord_Y < RectToPaint.Height / 3) Then
                    If (coord_X < RectToPaint.Width / 3) Then
                        GetCurrentViewport = 0
                    Else
                        If (coord_X < 2 * (RectToPaint.Width / 3)) Then
                            GetCurrentViewport = 1
                        Else
                            If (coord_X < 3 * (RectToPaint.Width / 3)) Then GetCurrentViewport = 2
                        End If
                    End If
                Else
                    If (Coord_Y < 2 * (RectToPaint.Height / 3)) Then
                        If (coord_X < RectToPaint.Width / 3) Then
                            GetCurrentViewport = 3
                        Else
                            If (coord_X < 2 * (RectToPaint.Width / 3)) Then
                                GetCurrentViewport = 4
                            Else
                                If (coord_X < 3 * (RectToPaint.Width / 3)) Then GetCurrentViewport = 5
                            End If
                        End If
                    Else
                        If (Coord_Y < 3 * (RectToPaint.Height / 3)) Then
                            If (coord_X < RectToPaint.Width / 3) Then
                                GetCurrentViewport = 6
                            Else
                                If (coord_X < 2 * (RectToPaint.Width / 3)) Then
                                    GetCurrentViewport = 7
                                Else
                                    If (coord_X < 3 * (RectToPaint.Width / 3)) Then GetCurrentViewport = 8
                                End If
                            End If
                        End If
                    End If
                End If

            ' For example, with width 900, height 600, x 700 and y 250: x is at least 450, so the
            ' point is in the right half. y lies from 200 up to 400, so it is in the middle row. x
            ' is at least 450 + 150 but below 450 + 300, so the result is 5.
            Case 10

                If (coord_X < RectToPaint.Width / 2) Then
                    GetCurrentViewport = 0
                Else
                    If (Coord_Y < RectToPaint.Height / 3) Then
                        If (coord_X < RectToPaint.Width / 2 + RectToPaint.Width / 2 / 3) Then
                            GetCurrentViewport = 1
                        Else
                            If (coord_X < RectToPaint.Width / 2 + 2 * (RectToPaint.Width / 2 / 3)) Then
                                GetCurrentViewport = 2
                            Else
                                If (coord_X < RectToPaint.Width / 2 + 3 * (RectToPaint.Width / 2 / 3)) Then GetCurrentViewport = 3
                            End If
                        End If
                    Else
                        If (Coord_Y < 2 * (RectToPaint.Height / 3)) Then
                            If (coord_X < RectToPaint.Width / 2 + RectToPaint.Width / 2 / 3) Then
                                GetCurrentViewport = 4
                            Else
                                If (coord_X < RectToPaint.Width / 2 + 2 * (RectToPaint.Width / 2 / 3)) Then
                                    GetCurrentViewport = 5
                                Else
                                    If (coord_X < RectToPaint.Width / 2 + 3 * (RectToPaint.Width / 2 / 3)) Then GetCurrentViewport = 6
                                End If
                            End If
                        Else
                            If (Coord_Y < 3 * (RectToPaint.Height / 3)) Then
                                If (coord_X < RectToPaint.Width / 2 + RectToPaint.Width / 2 / 3) Then
                                    GetCurrentViewport = 7
                                Else
                                    If (coord_X < RectToPaint.Width / 2 + 2 * (RectToPaint.Width / 2 / 3)) Then
                                        GetCurrentViewport = 8
                                    Else
                                        If (coord_X < RectToPaint.Width / 2 + 3 * (RectToPaint.Width / 2 / 3)) Then GetCurrentViewport = 9
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

        End Select
    End Function

    Friend Function GetLastViewport() As Integer
        Return _lastViewport
    End Function

    Private Sub WebStep_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ' Marks every key as an input key, so keys such as arrows and Tab reach the control
        ' instead of being used for dialog navigation.
        e.IsInputKey = True
    End Sub

    Public Enum NavigationButtonEvents As Integer
        leftDown = 0
        leftUp = 1
        rightDown = 2
        rightUp = 3
    End Enum

End Class
