' Turns internal input, navigation and rendering notifications into the public events that
' consumers subscribe to, mostly through thin Friend wrappers that each raise one event. Some
' wrappers also touch shared state first. Hot-tracking stores the tracked id, and the captured
' left-down and double-click paths read the current viewport. An export-completed handler raises
' nothing; it copies the bridge's lookup tables into class fields.
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

Partial Public Class CadFaster3DEngine
    Implements I3DComponent, WebStep.ICF_NotificationEvent, WebStep.ICF_Notification

    Friend Sub RaiseMouseMove()
        RaiseEvent mouseMove()
    End Sub

    Friend Sub RaiseKeyDown(ByVal keyAscii As System.Int32)
        RaiseEvent keyDown(keyAscii)
    End Sub

    Friend Sub RaiseKeyUp(ByVal keyAscii As System.Int32)
        RaiseEvent keyUp(keyAscii)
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

    ''' <summary>
    ''' Runs when the bridge reports a finished export. It replaces the node index, layer name sets,
    ''' name-to-id map, grids, rendered actors and far-away actor transformations together, so these
    ''' fields all describe the same export.
    ''' </summary>
    Private Sub SyncBridgeState() Handles _bridgeObject.ExportCompleted
        _nodeIndexMap = _bridgeObject.NodeIndex
        _groupMembers = CadFasterBridge.LayerNameSets
        _idAliases = CadFasterBridge.NameToIdMap
        _grids = CadFasterBridge.Grids
        _actors = CadFasterBridge.RenderedActors
        _actorOffsets = CadFasterBridge.FarAwayActorTransformations
    End Sub

    Friend Sub RaiseHotTrack(ByVal actor As System.Int32)
        ' Zero means no actor, so both the stored id and the event argument map it to -1. For
        ' example, actor 0 stores -1 and raises hotTrack(-1), while actor 17 stores and raises 17.
        _hotTrackedId = If(actor <> 0, actor, -1)
        If actor <> 0 Then
            RaiseEvent hotTrack(actor)
        Else
            RaiseEvent hotTrack(-1)
        End If
    End Sub

    Friend Sub ResetHotTrack()
        ' Clears the last command and signals "nothing tracked" with -1, but leaves _hotTrackedId
        ' unchanged.
        _lastCommand = ""
        RaiseEvent hotTrack(-1)
    End Sub

    Friend Sub RaiseAreaSelection()
        ' Hands out the current _selectedIndices field, so the selection must be filled before
        ' this is called.
        RaiseEvent areaSelection(_selectedIndices)
    End Sub

    Friend Sub RaiseRightMouseButtonDown()
        RaiseEvent rightMouseButtonDown()
    End Sub

    Friend Sub RaiseRightMouseButtonUp()
        RaiseEvent rightMouseButtonUp()
    End Sub

    Friend Sub CaptureViewportAndRaiseLeftMouseDown()
        ' Records the viewport at press time before handlers run, so they can read it from
        ' _eventCounter.
        _eventCounter = getCurrentViewport()
        RaiseEvent leftMouseButtonDown()
    End Sub

    Friend Sub RaiseLeftMouseButtonDownAfter()
        RaiseEvent leftMouseButtonDownAfter()
    End Sub

    Friend Sub RefreshAndRaiseLeftMouseButtonUp()
        RaiseEvent leftMouseButtonUp()
    End Sub

    Friend Sub RaiseMiddleMouseButtonDown()
        RaiseEvent middleMouseButtonDown()
    End Sub

    Friend Sub RaiseMiddleMouseButtonUp()
        RaiseEvent middleMouseButtonUp()
    End Sub

    Friend Sub OnNavigating()
        RaiseEvent navigating()
    End Sub

    Friend Sub OnStoppedNavigating()
        RaiseEvent stoppedNavigating()
    End Sub

    Friend Sub RaiseMouseMoveBefore()
        RaiseEvent mouseMoveBefore()
    End Sub

    Friend Sub OnMouseMove()
        RaiseEvent mouseMove()
    End Sub

    Friend Sub RaiseViewportChanged()
        RaiseEvent viewportChanged()
    End Sub

    Friend Sub RaiseDoubleClick()
        ' The active viewport key is read at raise time and passed to handlers as the event
        ' argument.
        Dim viewportKey As System.Int32 = GetActiveViewportKey()
        RaiseEvent doubleClick(viewportKey)
    End Sub

    Friend Sub RaisePaint()
        RaiseEvent paint()
    End Sub

    Friend Sub RaiseMouseWheel()
        RaiseEvent mouseWheel()
    End Sub

    Friend Sub RaiseMeasurementAdded(ByVal measurement As System.String)
        RaiseEvent measurementAdded(measurement)
    End Sub

End Class
