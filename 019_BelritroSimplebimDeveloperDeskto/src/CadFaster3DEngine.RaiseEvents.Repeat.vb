' Turns mouse-wheel input into a zoom centred on the pointer in the current viewport, and relays
' input and view notifications to the class's public events. ApplyWheelZoom reads the viewport's
' zoom level and model-view matrix, shifts the translation by the pointer's offset from the
' viewport centre, then writes both back and refreshes. Between calls, _pendingEventId keeps the
' last accepted wheel delta. The Secondary relays raise the same events as their counterparts, so
' handlers cannot tell the two sources apart.
Imports Belritro.simplebim.Developer.Desktop.Geometry3D

Partial Public Class CadFaster3DEngine
    Implements I3DComponent
    Implements WebStep.ICF_Notification
    Implements WebStep.ICF_NotificationEvent

    Friend Sub ApplyWheelZoom(ByVal delta As Integer, ByVal mouseX As Integer, ByVal mouseY As Integer)
        If _suspendWheelZoom Then
            Return
        End If
        Dim viewPort As WebStep.ICF_ViewPort = Nothing
        Dim offsetX As Double = 0
        Dim offsetY As Double = 0
        Dim bounds As System.Drawing.Rectangle = Nothing
        Dim panX As Double = 0
        Dim panY As Double = 0
        Dim zoomDivisor As Double = 8.5
        Dim zoomLevel As Double = 0
        Dim viewportIndex As Integer = GetWebStepValue(CType(_wepstepControl, BelritroWepStep))
        zoomLevel = GetViewZoomLevel(ViewPorts(viewportIndex))
        ' A delta is accepted only when it is a whole multiple of 120 and the zoom is above the
        ' threshold; otherwise the last accepted delta is replayed.
        If zoomLevel > 1.0E-11 AndAlso delta Mod 120 = 0 Then
            _pendingEventId = delta
        Else
            delta = _pendingEventId
        End If
        Dim aspectX As Double
        Dim aspectY As Double
        Dim scaleAdjust As Double = 0
        Dim scale As Double = AbsoluteValue(delta / 120)
        aspectX = 1
        aspectY = 1
        bounds = GetViewportBounds(viewportIndex)
        If bounds.Width > bounds.Height Then
            aspectX = bounds.Width / bounds.Height
            ' Both branches give the same factor; only the aspect correction differs. For delta
            ' 120, scale is 1 and scaleAdjust is 0.3.
            scaleAdjust = 1.3 * scale - 1
        Else
            aspectY = bounds.Height / bounds.Width
            scaleAdjust = 1.3 * scale - 1
        End If
        ' When zooming in, the zoom grows before the pan, so the pan below is computed with the
        ' larger zoom.
        If delta > 0 Then
            zoomLevel = zoomLevel * 1.3 * scale
        End If
        zoomDivisor = 1 / scaleAdjust
        offsetX = mouseX - bounds.Left - bounds.Width / 2
        offsetY = mouseY - bounds.Top - bounds.Height / 2
        ' Since zoomDivisor is 1/scaleAdjust, the pan is the negated pointer offset times
        ' scaleAdjust. A pointer 100 px right of centre with delta 120 gives panX of about -30.
        panX = -offsetX / zoomDivisor
        panY = -offsetY / zoomDivisor
        ' Zooming out flips the pan, so the view moves away from the pointer rather than toward
        ' it.
        If delta <= 0 Then
            panX = -panX
            panY = -panY
        End If
        ' Indices 12 and 13 are written below, so the array sized by MK_MBUTTON must hold at least
        ' 14 elements.
        Dim matrix As Double() = New Double(MK_MBUTTON - 1) {}
        Dim modelRadius As Double = 0
        viewPort = ViewPorts(viewportIndex)
        ViewPorts(viewportIndex).getModelViewMatrix(matrix)
        modelRadius = ReadModelRadius(_hostPalette)
        matrix(12) = matrix(12) + panX * modelRadius / zoomLevel / bounds.Width * aspectX
        matrix(13) = matrix(13) - panY * modelRadius / zoomLevel / bounds.Height * aspectY
        viewPort.setModelViewMatrix(matrix)
        ' Zooming out shrinks the zoom only after the pan, so that pan used the pre-zoom-out
        ' level.
        If delta < 0 Then
            zoomLevel = zoomLevel * 0.79 ^ scale
        End If
        viewPort.setViewZoomLevel(zoomLevel)
        refreshViewport(viewportIndex)
        _isHostInitialized = False
    End Sub

    Friend Sub RaiseMouseMove()
        RaiseEvent mouseMove()
    End Sub

    Friend Sub RaiseKeyDown(ByVal key As Integer)
        RaiseEvent keyDown(key)
    End Sub

    Friend Sub RaiseKeyUp(ByVal key As Integer)
        RaiseEvent keyUp(key)
    End Sub

    Friend Sub RaiseLeftMouseButtonDown()
        RaiseEvent leftMouseButtonDown()
    End Sub

    Friend Sub RaiseLeftMouseButtonUp()
        RaiseEvent leftMouseButtonUp()
    End Sub

    Friend Sub RaiseNavigating()
        RaiseEvent navigating()
    End Sub

    Friend Sub RaiseStoppedNavigating()
        RaiseEvent stoppedNavigating()
    End Sub

    Private Sub RaiseModelIsReady() Handles _bridgeObject.dj
        RaiseEvent modelIsReady()
    End Sub

    Friend Sub RaiseHotTrack(ByVal objectId As Integer)
        ' An id of 0 is reported to handlers as -1.
        If objectId <> 0 Then
            RaiseEvent hotTrack(objectId)
        Else
            RaiseEvent hotTrack(-1)
        End If
    End Sub

    Friend Sub RaiseAreaSelection()
        RaiseEvent areaSelection(_selectedIds)
    End Sub

    Friend Sub RaiseRightMouseButtonUp()
        RaiseEvent rightMouseButtonUp()
    End Sub

    Friend Sub RaiseLeftMouseButtonDownAndCaptureViewport()
        ' The current viewport is stored before the event, so handlers can read it.
        _eventCounter = getCurrentViewport()
        RaiseEvent leftMouseButtonDown()
    End Sub

    Friend Sub RaiseLeftMouseButtonUpSecondary()
        RaiseEvent leftMouseButtonUp()
    End Sub

    Friend Sub RaiseNavigatingSecondary()
        RaiseEvent navigating()
    End Sub

    Friend Sub RaiseStoppedNavigatingSecondary()
        RaiseEvent stoppedNavigating()
    End Sub

    Friend Sub RaiseMouseMoveSecondary()
        RaiseEvent mouseMove()
    End Sub

    Friend Sub RaiseViewportChanged()
        RaiseEvent viewportChanged()
    End Sub

    Friend Sub RaiseDoubleClick()
        ' Handlers receive GetEngineCount's result as the id.
        Dim objectId As Integer = GetEngineCount(Me)
        RaiseEvent doubleClick(objectId)
    End Sub

    Friend Sub RaisePaint()
        RaiseEvent paint()
    End Sub

End Class
