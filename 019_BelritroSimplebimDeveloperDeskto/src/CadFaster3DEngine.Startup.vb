' Builds, configures and tears down a WebStep-based 3D view hosted inside a palette control.
' GetCellBounds turns the engine window size and the palette's converted position into one screen
' rectangle per viewport tile. ConfigureMouseLogic sets the engine's display options and
' performance level and builds the mouse-button-logic objects, and InitializeBridge connects a
' bridge object to the palette's model player and the hosted control. The window, control,
' palette, viewport and camera collections, mouse logic fields and bridge are shared state:
' unloadModel and ReleaseResources clear the same fields. OnApplicationIdle draws only while
' _isCameraStored is False and the window still exists.
#Region "Imports directives"
Imports System.Drawing
Imports System.Windows.Forms
Imports WebStep
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

#End Region


Partial Public Class CadFaster3DEngine
    Implements I3DComponent, ICF_NotificationEvent, ICF_Notification

#Region "Class implementation"

#Region "Interface implementations"

#Region "Interface IBimComponent"

#Region "Code goes here"

    ''' <summary>
    ''' function that assign tiles to viewports according tile type
    ''' </summary>
    ''' <param name="tileType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCellBounds(ByVal tileType As Integer) As Rectangle
        ' Computes the rectangle for one tile from the viewport count and the tile index, with all
        ' offsets measured from the palette's converted location. Viewport counts other than 1, 2,
        ' 3, 4, 9 and 10 give the whole window, and so does an unknown tile index for 4, 9 or 10
        ' viewports.
        Dim tileArea As Rectangle
        Dim w As UInteger
        Dim h As UInteger
        Dim paletteSize As System.Drawing.Point
        ' w and h are filled by reference and are unsigned, so every size below goes through
        ' floating-point division and CInt; for an odd w = 801, w / 2 = 400.5 rounds to even,
        ' giving 400.
        Call _wepstepWindow.getWindowSize(w, h)
        paletteSize = ConvertToScreenPoint(_hostPalette, _hostPalette.Location)
        Select Case _viewPorts.Count
            Case 1
                tileArea = New Rectangle(paletteSize, New Size(CInt(w), CInt(h)))
            Case 2
                ' With two viewports both tiles are w/2 by h/2 side by side along the top, and any
                ' tileType other than 0 selects the right-hand tile.
                If tileType = 0 Then
                    tileArea = New Rectangle(paletteSize, New Size(CInt(w / 2), CInt(h / 2)))
                Else
                    tileArea = New Rectangle(paletteSize.X + CInt(w / 2), paletteSize.Y, CInt(w / 2), CInt(h / 2))
                End If
            Case 3
                ' Three viewports: for w = 900, h = 600, tile 0 is 600x600 on the left, tile 1 is
                ' 300x300 at X+600, and any tileType other than 0 or 1 gives the 300x300 tile at
                ' X+600, Y+300.
                If tileType = 0 Then
                    tileArea = New Rectangle(paletteSize, New Size(CInt(2 / 3 * w), CInt(h)))
                ElseIf tileType = 1 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(2 / 3 * w), paletteSize.Y, CInt(1 / 3 * w), CInt(h / 2))
                Else
                    tileArea = New Rectangle(paletteSize.X + CInt(2 / 3 * w), paletteSize.Y + CInt(h / 2), CInt(1 / 3 * w), CInt(h / 2))
                End If
            Case 4
                ' Four viewports form a 2x2 grid read row by row: 0 and 1 on top, 2 and 3 below.
                If tileType = 0 Then
                    tileArea = New Rectangle(paletteSize.X, paletteSize.Y, CInt(w / 2), CInt(h / 2))
                ElseIf tileType = 1 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(w / 2), paletteSize.Y, CInt(w / 2), CInt(h / 2))
                ElseIf tileType = 2 Then
                    tileArea = New Rectangle(paletteSize.X, paletteSize.Y + CInt(h / 2), CInt(w / 2), CInt(h / 2))
                ElseIf tileType = 3 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(w / 2), paletteSize.Y + CInt(h / 2), CInt(w / 2), CInt(h / 2))
                Else
                    tileArea = New Rectangle(paletteSize, New Size(CInt(w), CInt(h)))
                End If
            Case 9
                ' Nine viewports form a 3x3 grid read row by row; tile k sits at column k Mod 3
                ' and row k \ 3, each w/3 by h/3.
                If tileType = 0 Then
                    tileArea = New Rectangle(paletteSize.X, paletteSize.Y, CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 1 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(1 * (w / 3)), paletteSize.Y, CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 2 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(2 * (w / 3)), paletteSize.Y, CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 3 Then
                    tileArea = New Rectangle(paletteSize.X, paletteSize.Y + CInt(1 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 4 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(1 * (w / 3)), paletteSize.Y + CInt(1 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 5 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(2 * (w / 3)), paletteSize.Y + CInt(1 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 6 Then
                    tileArea = New Rectangle(paletteSize.X, paletteSize.Y + CInt(2 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 7 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(1 * (w / 3)), paletteSize.Y + CInt(2 * (h / 3)), CInt(w / 3), CInt(h / 3))
                ElseIf tileType = 8 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(2 * (w / 3)), paletteSize.Y + CInt(2 * (h / 3)), CInt(w / 3), CInt(h / 3))
                Else
                    tileArea = New Rectangle(paletteSize, New Size(CInt(w), CInt(h)))
                End If
            Case 10
                ' Ten viewports: tile 0 fills the left half at full height, and tiles 1 to 9 form
                ' a 3x3 grid of w/6 by h/3 cells on the right half. For w = 1200, h = 900, tile 0
                ' is 600x900 and tile 5 is 200x300 at X+800, Y+300. Tile 1 starts at w/2, which
                ' equals 3 * (w/6).
                If tileType = 0 Then
                    tileArea = New Rectangle(paletteSize, New Size(CInt(w / 2), CInt(h)))
                ElseIf tileType = 1 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(w / 2), paletteSize.Y, CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 2 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(4 * (w / 6)), paletteSize.Y, CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 3 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(5 * (w / 6)), paletteSize.Y, CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 4 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(3 * (w / 6)), paletteSize.Y + CInt(h / 3), CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 5 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(4 * (w / 6)), paletteSize.Y + CInt(h / 3), CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 6 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(5 * (w / 6)), paletteSize.Y + CInt(h / 3), CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 7 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(3 * (w / 6)), paletteSize.Y + CInt(2 * (h / 3)), CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 8 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(4 * (w / 6)), paletteSize.Y + CInt(2 * (h / 3)), CInt(w / 6), CInt(h / 3))
                ElseIf tileType = 9 Then
                    tileArea = New Rectangle(paletteSize.X + CInt(5 * (w / 6)), paletteSize.Y + CInt(2 * (h / 3)), CInt(w / 6), CInt(h / 3))
                Else
                    tileArea = New Rectangle(paletteSize, New Size(CInt(w), CInt(h)))
                End If
            Case Else
                tileArea = New Rectangle(paletteSize, New Size(CInt(w), CInt(h)))
        End Select

        ' tileArea is assigned on every branch, so the returned value is never left at its
        ' default.
        Return tileArea
    End Function


#End Region

    ''' <summary>
    ''' Setup additional engine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConfigureMouseLogic()
        ' Registration and display options are set on the window before any mouse logic is created
        ' from it.
        _wepstepWindow.setRegistrationKeys(20531, 99930)
        _wepstepWindow.mDlgNeedStyles = 30
        _wepstepWindow.mProjectionType = WSProjectionType.wsPOrtogonalProjection
        _wepstepWindow.mDisplayType = WSDisplayType.wsdShaded
        ' Chooses a performance control value by actor count: above 300000 gives 100, above 100000
        ' gives 50, above 50000 gives 30, otherwise 10. For 120000 actors the second test matches
        ' and the value is 50. Without reference geometry the lowest value, 10, is used.
        If (Not _referenceGeometry Is Nothing) Then
            If _referenceGeometry.Actors.Count > 300000 Then
                _wepstepWindow.mPerfomanceControlValue = 100
            ElseIf _referenceGeometry.Actors.Count > 100000 Then
                _wepstepWindow.mPerfomanceControlValue = 50
            ElseIf _referenceGeometry.Actors.Count > 50000 Then
                _wepstepWindow.mPerfomanceControlValue = 30
            Else
                _wepstepWindow.mPerfomanceControlValue = 10
            End If
        Else
            _wepstepWindow.mPerfomanceControlValue = 10
        End If

        ' _extraButton1Logic is created here but gets no key mappings in this method.
        _extraButton1Logic = _wepstepWindow.createMouseButtonLogic()
        ' _middleButtonLogic carries the same key mappings as _defaultMouseLogic plus key 1 mapped
        ' to focus.
        _middleButtonLogic = _wepstepWindow.createMouseButtonLogic()
        _middleButtonLogic.set(1, WSMouseButtonAction.wsmbaFocus)
        _middleButtonLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _middleButtonLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _middleButtonLogic.set(2, WSMouseButtonAction.wsmbaRotate)
        _middleButtonLogic.set(10, WSMouseButtonAction.wsmbaPan)
        _middleButtonLogic.set(6, WSMouseButtonAction.wsmbaZoom)

        _defaultMouseLogic = _wepstepWindow.createMouseButtonLogic()
        _defaultMouseLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _defaultMouseLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _defaultMouseLogic.set(2, WSMouseButtonAction.wsmbaRotate)
        _defaultMouseLogic.set(10, WSMouseButtonAction.wsmbaPan)
        _defaultMouseLogic.set(6, WSMouseButtonAction.wsmbaZoom)

        ' _panMouseLogic maps keys 1, 9 and 5 where the default logic uses 2, 10 and 6, while
        ' keeping 16 for zoom and 20 for rotate.
        _panMouseLogic = _wepstepWindow.createMouseButtonLogic()
        _panMouseLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _panMouseLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _panMouseLogic.set(1, WSMouseButtonAction.wsmbaRotate)
        _panMouseLogic.set(9, WSMouseButtonAction.wsmbaPan)
        _panMouseLogic.set(5, WSMouseButtonAction.wsmbaZoom)

        ' Area selection starts from the default mappings and adds keys 1, 9 and 5 for area
        ' selection.
        _areaSelectionMouseLogic = _wepstepWindow.createMouseButtonLogic()
        _areaSelectionMouseLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _areaSelectionMouseLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _areaSelectionMouseLogic.set(2, WSMouseButtonAction.wsmbaRotate)
        _areaSelectionMouseLogic.set(10, WSMouseButtonAction.wsmbaPan)
        _areaSelectionMouseLogic.set(6, WSMouseButtonAction.wsmbaZoom)
        _areaSelectionMouseLogic.set(1, WSMouseButtonAction.wsmbaAreaSelection)
        _areaSelectionMouseLogic.set(9, WSMouseButtonAction.wsmbaAreaSelection)
        _areaSelectionMouseLogic.set(5, WSMouseButtonAction.wsmbaAreaSelection)

        ' This logic maps only three keys, and key 10 goes to zoom here, whereas most of the other
        ' logic objects map it to pan.
        _mouseButtonLogic = _wepstepWindow.createMouseButtonLogic()
        _mouseButtonLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _mouseButtonLogic.set(2, WSMouseButtonAction.wsmbaPan)
        _mouseButtonLogic.set(10, WSMouseButtonAction.wsmbaZoom)

        ' Clipping edit, measure and camera logic each keep the default navigation keys and add a
        ' single key for their own action: 5 for clipping edit, 1 for measure and 1 for camera
        ' walk.
        _clippingEditMouseButtonLogic = _wepstepWindow.createMouseButtonLogic()
        _clippingEditMouseButtonLogic.set(5, WSMouseButtonAction.wsmbaClippingEdit)
        _clippingEditMouseButtonLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _clippingEditMouseButtonLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _clippingEditMouseButtonLogic.set(2, WSMouseButtonAction.wsmbaRotate)
        _clippingEditMouseButtonLogic.set(10, WSMouseButtonAction.wsmbaPan)
        _clippingEditMouseButtonLogic.set(6, WSMouseButtonAction.wsmbaZoom)

        _measureMouseLogic = _wepstepWindow.createMouseButtonLogic()
        _measureMouseLogic.set(1, WSMouseButtonAction.wsmbaMeasure)
        _measureMouseLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _measureMouseLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _measureMouseLogic.set(2, WSMouseButtonAction.wsmbaRotate)
        _measureMouseLogic.set(10, WSMouseButtonAction.wsmbaPan)
        _measureMouseLogic.set(6, WSMouseButtonAction.wsmbaZoom)

        _cameraMouseLogic = _wepstepWindow.createMouseButtonLogic()
        _cameraMouseLogic.set(1, WSMouseButtonAction.wsmbaCameraWalk)
        _cameraMouseLogic.set(16, WSMouseButtonAction.wsmbaZoom)
        _cameraMouseLogic.set(20, WSMouseButtonAction.wsmbaRotate)
        _cameraMouseLogic.set(2, WSMouseButtonAction.wsmbaRotate)
        _cameraMouseLogic.set(10, WSMouseButtonAction.wsmbaPan)
        _cameraMouseLogic.set(6, WSMouseButtonAction.wsmbaZoom)

        ' Only the Default and Pan modes activate a logic here; in any other mode the window's
        ' active mouse logic is left as it was.
        Select Case _mouseMode
            Case MouseModeType.Default
                _wepstepWindow.setActiveMouseButtonLogic(_defaultMouseLogic)
            Case MouseModeType.Pan
                _wepstepWindow.setActiveMouseButtonLogic(_panMouseLogic)
        End Select

        ' Registers this instance as the notification handler, which the class's notification
        ' interfaces suit, and passes the same 0.87 for all six gradient components.
        SetNotificationHandler(_wepstepWindow, Me)
        SetGradientColors(_wepstepWindow, 0.87, 0.87, 0.87, 0.87, 0.87, 0.87)
    End Sub

    ''' <summary>
    ''' Creates the bridge object and attaches it to the 3D control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeBridge()
        ' The cast throws an InvalidCastException if _wepstepControl is not a BelritroWepStep, and
        ' in that case BridgeAddin is left unchanged.
        _bridgeObject = New CadFasterBridge()
        _bridgeObject.ModelPlayer = _hostPalette.ModelPlayer
        _bridgeObject.WebStepControl = CType(_wepstepControl, BelritroWepStep)
        BridgeAddin = _bridgeObject
        ' The message is posted only after BridgeAddin has been assigned, so its receiver can
        ' already see the bridge.
        PostMessage(_quickStepHandle, 1025, New IntPtr(0), New IntPtr(0))
    End Sub

    ''' <summary>
    ''' Additinal setup in model ready
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub modelReady()
        ' Overridable hook: derived classes can extend model-ready handling, while the base only
        ' positions the model.
        setModelPosition()
        Return
    End Sub

    ''' <summary>
    ''' Unload model in component and free resources
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function unloadModel() As Boolean Implements I3DComponent.unloadModel
        Try
            ' Each collection is cleared inside Try/Finally so the field is set to Nothing even if
            ' Clear throws; that exception still reaches the outer Catch, which reports it and
            ' returns False.
            If (Not _cameras Is Nothing) Then
                Try
                    _cameras.Clear()
                Finally
                    ' Operation after Try block is completed
                    _cameras = Nothing
                End Try
            End If
            _defaultMouseLogic = Nothing
            _panMouseLogic = Nothing
            _clippingEditMouseButtonLogic = Nothing
            _measureMouseLogic = Nothing
            _cameraMouseLogic = Nothing
            _middleButtonLogic = Nothing
            _extraButton1Logic = Nothing
            _areaSelectionMouseLogic = Nothing
            _quickStepHandle = IntPtr.Zero
            ' Detach runs before the control is removed from the palette and disposed, and the
            ' palette reference is still set at this point because it is cleared only afterwards.
            If (Not _wepstepControl Is Nothing) Then
                Try
                    CType(_wepstepControl, BelritroWepStep).Detach()
                    If _hostPalette IsNot Nothing Then
                        _hostPalette.Controls.Remove(_wepstepControl)
                    End If
                    _wepstepControl.Dispose()
                Finally
                    ' Operation after Try block is completed
                    _wepstepControl = Nothing
                End Try
            End If
            ' After this point _document, _wepstepWindow and the viewport list are Nothing, so
            ' GetCellBounds, ConfigureMouseLogic and TryGetComponent throw a
            ' NullReferenceException until new objects are assigned.
            _hostPalette = Nothing
            _referenceGeometry = Nothing
            If Not _viewPorts Is Nothing Then
                Try
                    _viewPorts.Clear()
                Finally
                    ' Operation after Try block is completed
                    _viewPorts = Nothing
                End Try
            End If
            BridgeAddin = Nothing
            _bridgeObject = Nothing
            _document = Nothing
            _wepstepWindow = Nothing
            ' Unlike ReleaseResources, this method does not set _isCameraStored; OnApplicationIdle
            ' still stops drawing because it checks for a null window.
            Return True
        Catch ex As Exception
            Belritro.Simplebim.Developer.Core.Application.ReportInformation("in 3DEngine unloadModel method... Resources of 3D engine where not free correctly")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Releases the 3D control and all mouse logic
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReleaseResources()
        ' Does nothing when no window exists, so calling it a second time has no effect.
        If _wepstepWindow IsNot Nothing Then
            ' Set first so that OnApplicationIdle stops drawing before the window and control are
            ' released.
            _isCameraStored = True
            If _wepstepControl IsNot Nothing Then
                ' Only a Finally guards this block: an exception from Detach or Dispose leaves the
                ' control field as Nothing but escapes this method, skipping the rest of the
                ' cleanup.
                Try
                    CType(_wepstepControl, BelritroWepStep).Detach()
                    If _hostPalette IsNot Nothing Then
                        _hostPalette.Controls.Remove(_wepstepControl)
                    End If
                    _wepstepControl.Dispose()
                Finally
                    _wepstepControl = Nothing
                End Try
            End If
            ' The viewport and camera collections are cleared but kept as objects, and
            ' _hostPalette and _referenceGeometry are kept as well, unlike in unloadModel.
            If _viewPorts IsNot Nothing Then
                _viewPorts.Clear()
            End If
            If _cameras IsNot Nothing Then
                _cameras.Clear()
            End If
            _wepstepWindow = Nothing
            BridgeAddin = Nothing
            _bridgeObject = Nothing
            _document = Nothing
            _defaultMouseLogic = Nothing
            _panMouseLogic = Nothing
            _clippingEditMouseButtonLogic = Nothing
            _measureMouseLogic = Nothing
            _cameraMouseLogic = Nothing
            _middleButtonLogic = Nothing
            _extraButton1Logic = Nothing
            _areaSelectionMouseLogic = Nothing
            _quickStepHandle = IntPtr.Zero
        End If
    End Sub

    ''' <summary>
    ''' Draws one frame of the active viewport when the application is idle
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnApplicationIdle(ByVal sender As Object, ByVal e As EventArgs)
        ' The signature fits an idle event handler; each call draws at most one frame of the
        ' active viewport.
        If Not _isCameraStored Then
            ' getActiveViewport is called twice, once for the null check and once to draw.
            If _wepstepWindow IsNot Nothing AndAlso _wepstepWindow.getActiveViewport() IsNot Nothing Then
                _wepstepWindow.getActiveViewport().drawOneFrame()
            End If
        End If
    End Sub

    ''' <summary>
    ''' function returns component of the document according its id
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function TryGetComponent(ByVal componentId As Integer, ByRef component As ICF_3dComponent) As Boolean
        ' Components are looked up by the decimal string form of the id, so id 42 is requested as
        ' "42". _document must be set, otherwise this line throws.
        component = _document.getComponent(componentId.ToString())
        If component Is Nothing Then
            Return False
        End If
        Return True
    End Function


#End Region


#End Region

#Region "Grid"

    ''' <summary>
    ''' function returns grid according its referenced Handle
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getGridByHandle(ByVal handle As Integer, ByRef grid As ICF_Grid) As Boolean
        ' When the handle is absent the function falls off its end and returns False, the default
        ' for Boolean, with grid set by TryGetValue.
        If (_grids.TryGetValue(handle, grid)) Then
            Return True
        End If
    End Function
#End Region

#End Region
End Class
