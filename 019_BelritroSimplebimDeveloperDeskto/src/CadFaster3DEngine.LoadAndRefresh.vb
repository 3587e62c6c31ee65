' Hosts an external 3D rendering control and manages its lifecycle, redraws, picking and mouse
' modes for a set of numbered viewports. loadModel and reloadModel release earlier resources,
' create and attach the control, build the viewports, then wire mouse logic and the bridge, in
' that order. Picked offsets in mPickedPositions are combined with viewport rotation centres or
' component translations to produce world coordinates. The _isCameraStored flag set during loading
' suppresses redraws in refresh and refreshViewport. Mouse mode is kept in _mouseMode so it can be
' recorded before the window exists and applied later by ApplyMouseMode.
#Region "Imports"

Imports System.Runtime.InteropServices

Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

#End Region

Partial Public Class CadFaster3DEngine
    Implements I3DComponent

#Region "Fields"
    ''' <summary>
    ''' Picked offsets indexed by viewport number; endPointPicking and getTransformation add them to
    ''' a base point, and reloadModel resets entries 0 to 9 to new vectors.
    ''' </summary>
    Private mPickedPositions As Vector3()
#End Region

#Region "Locals"

#End Region

#Region "Helpers"
    ''' <summary>
    ''' Returns True and sets sguid only when the input, after alias lookup, parses as an Int32; for
    ''' example "7" gives 7, while a 36-character GUID-length key missing from _idAliases gives
    ''' False at once.
    ''' </summary>
    Private Function TryResolveViewportId(sIn As String, ByRef sguid As Integer) As Boolean
        Dim sOut As String = String.Empty

        If sIn.Length = 36 Then
            If _idAliases.TryGetValue(sIn, sOut) = False Then
                Return False
            Else
                ' A known 36-character key is replaced by its alias, which must itself parse as an
                ' integer.
                sIn = sOut
            End If
        End If

        Dim suid As Integer = 0

        If Int32.TryParse(sIn, suid) Then
            sguid = suid
            Return True
        End If

        Return False

    End Function

    Private Sub InvalidateWindow()
        Dim p As IntPtr = _wepstepWindow.getHWND
        ' Marks the whole client area of the render window for repainting without erasing the
        ' background.
        InvalidateRect(p.ToInt32(), IntPtr.Zero, False)
    End Sub

#End Region

#Region "Load Model"

    Public Function loadModel(numberOfViewports As Integer) As Boolean Implements I3DComponent.loadModel
        ' A disposed or unloaded engine does nothing.
        If Not _isDisposed AndAlso Not Unloaded Then
            _isCameraStored = True
            _cameraDistance = 0.0

            ' Earlier control and viewport resources are released before new ones are created, so
            ' a reload does not stack a second control on the first.
            ReleaseResources()

            Try
                createWebStep()

                CType(_wepstepControl, BelritroWepStep).Attach(Me)

                _wepstepWindow = CType(_wepstepControl, BelritroWepStep).getThis()
                _quickStepHandle = _wepstepControl.Handle

                createViewPorts(numberOfViewports, True)

                ConfigureMouseLogic()
                InitializeBridge()

                _hasRetried = False

            Catch ex As Exception
                ' The load is retried once after forcing finalizers and a collection; a second
                ' failure in the retry propagates, and the flag is cleared afterwards so a later
                ' load may retry again.
                If Not _hasRetried Then
                    'probably an out-of-memory with the loaded 3d model requiring to flush the processing queue
                    GC.WaitForPendingFinalizers()
                    GC.Collect()
                    _hasRetried = True
                    loadModel(numberOfViewports)
                Else
                    Throw ex
                End If

                _hasRetried = False
            End Try

        End If
    End Function

    Public Function reloadModel(numberOfViewports As Integer) As Boolean Implements I3DComponent.reloadModel

        If _isDisposed Then Return False

        If Unloaded Then Return False

        _isCameraStored = True
        _cameraDistance = 0.0

        ReleaseResources()

        createWebStep()

        DirectCast(Me._wepstepControl, BelritroWepStep).Attach(Me)

        _wepstepWindow = CType(_wepstepControl, BelritroWepStep).getThis()
        _quickStepHandle = _wepstepControl.Handle

        createViewPorts(numberOfViewports, True)

        ' Only viewport slots 0 to 9 get fresh picked offsets here.
        For i As Integer = 0 To 9
            mPickedPositions(i) = New Vector3
        Next

        ConfigureMouseLogic()
        InitializeBridge()
    End Function

#End Region

    Public Sub InvalidateAll() Implements I3DComponent.InvalidateAll
        InvalidateWindow()
    End Sub

    Public Sub refresh() Implements I3DComponent.refresh

        ' While cameras are stored nothing is drawn.
        If Not _isCameraStored Then
            Dim currentActiveVP As WebStep.ICF_ViewPort = _wepstepWindow.getActiveViewport
            ' Each viewport must be made active before drawing it, which changes the window's
            ' active viewport.
            For Each key In _viewPorts.Keys
                setActiveViewPort(key)
                _viewPorts(key).drawOneFrame()
            Next

            If _viewPorts IsNot Nothing AndAlso _viewPorts.Count > 0 Then
                ' The viewport that was active before the loop is restored and redrawn, so the
                ' user's active view is unchanged.
                _wepstepWindow.setActiveViewport(currentActiveVP.getID())
                currentActiveVP.drawOneFrame()
            End If
        End If
    End Sub

    Friend Sub DrawViewportAt(id As Integer)
        _viewPorts(id).drawOneFrame()
    End Sub

    Public Sub refreshViewport(viewport As Integer) Implements I3DComponent.refreshViewport
        If Not _isCameraStored Then
            setActiveViewPort(viewport)
            _viewPorts(viewport).drawOneFrame()
        End If
    End Sub

    Public Sub fitAll() Implements I3DComponent.fitAll

    End Sub

    Public Sub fitViewport(viewport As Integer) Implements I3DComponent.fitViewport

    End Sub

    Public Sub CommitAllChanges() Implements I3DComponent.CommitAllChanges

        ' Camera positions are saved before the commit and restored after it, so the views come
        ' back to where they were.
        storeCameraPositions()

        Dim document As WebStep.ICF_3dDocument = _wepstepWindow.getDocument()

        CommitDocumentChanges(document)

        ' The document reference is fully released as soon as the commit is done.
        Marshal.FinalReleaseComObject(document)

        loadSavedCameraPositions()
    End Sub

    Public Sub RaisePaintEvent() Implements I3DComponent.RaisePaintEvent
        CType(_wepstepControl, BelritroWepStep).RaisePaintsEvent = True
    End Sub

    Public Sub BeginShowToolTip() Implements I3DComponent.BeginShowToolTip

    End Sub

    Public Sub EndShowToolTip() Implements I3DComponent.EndShowToolTip

    End Sub

    Public Sub beginPointPicking() Implements I3DComponent.beginPointPicking

        ' Picking switches the window to the middle-button logic until endPointPicking reapplies
        ' the stored mouse mode.
        _wepstepWindow.setActiveMouseButtonLogic(_middleButtonLogic)

        If _hostPalette IsNot Nothing Then
            Me._hostPalette.Cursor = Cursors.Cross

        End If

        _isPicking = True
    End Sub

    Public Function endPointPicking() As Double() Implements I3DComponent.endPointPicking

        Me._hostPalette.Cursor = Cursors.Default

        Dim currentviewport As Integer = getCurrentViewport()

        ApplyMouseMode()

        _isPicking = False

        Dim trglob(2) As Double

        ' World point = rotation centre + picked offset, for example centre (10, 0, 5) and offset
        ' (1, 2, 3) give (11, 2, 8).
        trglob(0) = _rotationCenterPoints(currentviewport)(0) + mPickedPositions(currentviewport).mX
        trglob(1) = _rotationCenterPoints(currentviewport)(1) + mPickedPositions(currentviewport).mY
        trglob(2) = _rotationCenterPoints(currentviewport)(2) + mPickedPositions(currentviewport).mZ

        Return trglob
    End Function

    Public Function getCurrentViewport() As Integer Implements I3DComponent.getCurrentViewport
        Return CType(_wepstepControl, BelritroWepStep).GetLastViewport()
    End Function

    Public Function getPickedViewport() As Integer Implements I3DComponent.getPickedViewport
        Return _eventCounter
    End Function

    Public Function getOrientation(viewport As Integer, id As Integer) As Double() Implements I3DComponent.getOrientation
        Return New Double() {0, 0, 0}
    End Function

    Public Sub setOrientation(viewport As Integer, id As Integer, X As Double, Y As Double, Z As Double) Implements I3DComponent.setOrientation

        Dim comp As WebStep.ICF_3dComponent = Nothing

        Dim gridlinenames As HashSet(Of String) = Nothing
        Dim grWebStepGridLine As WebStep.ICF_Grid = Nothing

        ' An id that resolves to a component has its rotation reset; otherwise it is tried as a
        ' set of grid line names.
        If TryGetComponent(id, comp) Then
            ResetTransformation(comp)
            ReleaseComponent(comp)
            Return
        End If

        If TryGetViewportComponentNames(id, grWebStepGridLine, gridlinenames) Then

            ' Zero-filled arrays and an identity matrix are passed for every grid line.
            Dim qudarray(2) As Single

            Dim m As New Matrix4

            For Each gridlinename As String In gridlinenames
                grWebStepGridLine.setGridLineTransformation(gridlinename, m.Get(), qudarray, qudarray)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Overwrites elements 0 to 11 with identity values and keeps 12 to 15, so the component keeps
    ''' its position while its orientation and scale are reset.
    ''' </summary>
    Private Sub ResetTransformation(comp As WebStep.ICF_3dComponent)
        Dim transarray(15) As Double

        comp.getTransformation(transarray)
        transarray(0) = 1
        transarray(1) = 0
        transarray(2) = 0
        transarray(3) = 0
        transarray(4) = 0
        transarray(5) = 1
        transarray(6) = 0
        transarray(7) = 0
        transarray(8) = 0
        transarray(9) = 0
        transarray(10) = 1
        transarray(11) = 0
        comp.setTransformation(transarray)
    End Sub

    Public Function getRendererWindowControl() As System.Windows.Forms.Control Implements I3DComponent.getRendererWindowControl
        Return _wepstepControl
    End Function

    Public Function getTransformation(viewport As Integer, id As Integer) As Double() Implements I3DComponent.getTransformation

        Dim comp As WebStep.ICF_3dComponent = Nothing

        Dim tranmat As Double() = New Double(15) {}

        Dim trglob As Double() = New Double(2) {}

        If TryGetComponent(id, comp) Then
            comp.getTransformation(tranmat)
            ' Elements 12 to 14 of the 16-element matrix are the translation that
            ' ResetTransformation preserves; the picked offset of the given viewport is added to
            ' it.
            trglob(0) = tranmat(12) + mPickedPositions(viewport).mX
            trglob(1) = tranmat(13) + mPickedPositions(viewport).mY
            trglob(2) = tranmat(14) + mPickedPositions(viewport).mZ
            ReleaseComponent(comp)

            Return trglob
        Else
            ' An id that is not a component yields Nothing rather than an empty array.
            Return Nothing
        End If
    End Function

    Public Function getWindowSize() As System.Drawing.Size Implements I3DComponent.getWindowSize
        Dim windowHeight, windowWidth As UInt32
        _wepstepWindow.getWindowSize(windowWidth, windowHeight)

        Return New Size(CInt(windowWidth), CInt(windowHeight))
    End Function

    Public Sub hideAll(viewport As Integer) Implements I3DComponent.hideAll
        ' An empty actor collection is handed to setVisibility to hide everything.
        setVisibility(New ActorKeyValueCollection())
    End Sub

    Public Function reset() As Boolean Implements I3DComponent.reset
        Return False
    End Function

    Public Sub setActiveViewPort(viewport As Integer) Implements I3DComponent.setActiveViewPort
        ActivateViewport(viewport)
    End Sub

    Public Sub setBackGroundColor(color As Color) Implements I3DComponent.setBackGroundColor
        ' Channels are scaled from 0..255 to 0..1, so 255 becomes 1.0 and 128 about 0.502; the
        ' first three arguments are fixed at zero.
        _wepstepWindow.setGradientColors(0, 0, 0, color.R / 255, color.G / 255, color.B / 255)
    End Sub

    Public Sub setHost(ByRef hostPalette As palette3DBase) Implements I3DComponent.setHost
        _hostPalette = hostPalette
    End Sub

    Public Sub setMouseMode(mode As MouseModeType) Implements I3DComponent.setMouseMode
        ' Before the window exists the mode is only recorded; ApplyMouseMode sets the logic later.
        If _wepstepWindow Is Nothing Then
            SetMouseModeInternal(mode)
            Return
        End If

        ' A custom camera always uses its own logic and leaves _mouseMode unchanged.
        If _isCustomCamera Then
            _wepstepWindow.setActiveMouseButtonLogic(_mouseButtonLogic)
        Else
            ' Modes other than Drag and Select change nothing here.
            Select Case mode
                Case MouseModeType.Drag
                    _wepstepWindow.setActiveMouseButtonLogic(_defaultMouseLogic)
                    _mouseMode = mode

                Case MouseModeType.Select
                    _wepstepWindow.setActiveMouseButtonLogic(_panMouseLogic)
                    _mouseMode = mode
            End Select
        End If

        InvalidateWindow()
    End Sub

    Friend Sub SetMouseModeInternal(mode As MouseModeType)
        _mouseMode = mode
    End Sub

    Friend Sub ApplyMouseMode()
        ' Nothing is applied while InCache is set.
        If InCache Then
            Exit Sub
        End If

        Select Case _mouseMode
            Case MouseModeType.Drag
                _wepstepWindow.setActiveMouseButtonLogic(_defaultMouseLogic)

            Case MouseModeType.Select
                _wepstepWindow.setActiveMouseButtonLogic(_panMouseLogic)
        End Select
    End Sub

    Friend Sub ResetProjection()
        ' Returning to perspective also reapplies the stored mouse mode.
        Me._wepstepWindow.mProjectionType = WebStep.WSProjectionType.WS_PERSPECTIVE
        ApplyMouseMode()
    End Sub
End Class
