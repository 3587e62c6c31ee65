' Drives mouse and keyboard interaction in the 3D palette as a state machine over Status.
' StateMachine takes one trigger, acts on the current Status, and may switch Status while calling
' into the engine, the actor buckets and the palette's panels; it then returns the resulting
' Status. Two tables of nearly the same shape are used: one when the global mouse mode is Viewer
' and one otherwise. Modal states such as point picking, measuring, clipping and the context menu
' are entered from NotDefined and lead back to it, while _navigating and _updatingPanels are flags
' set along the way.
Imports Belritro.Simplebim.Core.Application
Imports Belritro.Simplebim.Core.DataCube
Imports Belritro.Simplebim.Core.DC
Imports Belritro.Simplebim.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Common

' Members of palette3DBase.DeveloperPlatform from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' trackingValue is read only by hotTracked, actorIds only by areaSelection, and
    ''' measurementText only by measurementCreated. A trigger that the current Status does not
    ''' handle changes nothing, and the current Status is returned.
    ''' </summary>
    Friend Function StateMachine(ByVal trigger As TriggerType, ByVal trackingValue As Integer, ByVal actorIds As Integer(), ByVal measurementText As String) As StatusType

      ' The three guards leave with Exit Function, so they return the enum's default value, not
      ' Status. A caller cannot read the current status from a guarded call.
      If _inPaletteCache Then Exit Function
      If _unloaded Then Exit Function
      If _suspended Then Exit Function

      ' The mouse mode is read again on every call, so a change of mode takes effect at the next
      ' trigger, even in the middle of an interaction.
      If ConfigurationObject.MouseModeValueGlobal = MouseModeType.Viewer Then

        Select Case Status

          ' Each measurementCreated adds one measurement for the last picked actor and stays in
          ' Measurement. Esc does nothing here, so only measurementEnd turns measuring off and
          ' leaves.
          Case StatusType.Measurement

            Select Case trigger
              Case TriggerType.measurementEnd
                Status = StatusType.NotDefined
                SetMeasuring(Engine3D, False)

              Case TriggerType.measurementCreated
                Dim measuredActor As Integer = GetLastPickedActor(Me.Engine3D)
                AddMeasurement(_actorBuckets, measuredActor, measurementText)

              Case TriggerType.esc

            End Select

          ' No transition in this function sets AreaSelection. Both areaSelection and esc return
          ' to NotDefined with the same status text, but only areaSelection applies actorIds.
          Case StatusType.AreaSelection

            Select Case trigger
              Case TriggerType.areaSelection
                Status = StatusType.NotDefined
                ApplyAreaSelection(actorIds)
                SetStatusText(GetStatusPanel(Me), GetText(20558))

              Case TriggerType.esc
                Status = StatusType.NotDefined
                SetStatusText(GetStatusPanel(Me), GetText(20558))

            End Select

          ' Either the end of a drag or leaving it returns to NotDefined; no transition in this
          ' function sets DoDragAndDrop.
          Case StatusType.DoDragAndDrop

            If trigger = TriggerType.dragAndDropEnded Or trigger = TriggerType.dragAndDropLeave Then
              Status = StatusType.NotDefined
            End If

          ' Idle state: every modal state in this table is entered from here.
          Case StatusType.NotDefined

            Select Case trigger
              Case TriggerType.leftMouseButtonDown
                ' In the viewer table a left press marks interaction active before picking starts.
                SetInteractionActive(True)
                Status = StatusType.PickActor

              Case TriggerType.quickSelectOpen
                SetMouseMode(Engine3D, MouseModeType.Simplebim)
                Status = StatusType.QuickSelectOpen

              Case TriggerType.middleMouseButtonDown
                SetInteractionActive(True)
                ' Shift is tested both as the modifier flag and as the key code. Without Shift the
                ' state still becomes Navigate with _navigating set, but BeginNavigation is not
                ' called.
                If GetModifierKeys() = Keys.Shift Or GetModifierKeys() = Keys.ShiftKey Then
                  BeginNavigation()
                End If
                _navigating = True
                Status = StatusType.Navigate

              Case TriggerType.pickPointStart
                Status = StatusType.PickPoint
                ' Highlights are cleared before each picking, measuring or clipping mode starts.
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                StartPointPicking(Engine3D)

              Case TriggerType.pickPointsStart
                Status = StatusType.PickPoints
                ' Earlier points are discarded so that a new multi-point session starts empty.
                If HasPickedPoints(Me) Then
                  ClearPickedPoints(Me)
                End If
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                StartPointPicking(Engine3D)

              Case TriggerType.pickBBPointStart
                Status = StatusType.PickBIMBANGPOINT
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                StartPointPicking(Engine3D)

              Case TriggerType.pickClippingPlaneStart
                Status = StatusType.PickClippingPlanes
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                ' Clipping-plane picking resets picking rather than starting point picking; the
                ' plane is read on the next left release.
                ResetPicking(Engine3D)

              Case TriggerType.editClippingPlanesStart
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                SetInteractionActive(True)
                ShowClippingHandles(Me.Engine3D)
                Status = StatusType.EditClippingPlanes

              Case TriggerType.measurementStart
                Status = StatusType.Measurement
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                SetMeasuring(Engine3D, True)

              Case TriggerType.rightMouseButtonDown
                SetInteractionActive(True)
                Status = StatusType.RightDown

              Case TriggerType.hotTracked
                ' trackingValue is forwarded only when hot tracking is enabled in the
                ' configuration; Status stays NotDefined.
                If IsHotTrackingEnabled(ConfigurationObject) Then
                  HandleHotTracked(trackingValue)
                End If

              Case TriggerType.mouseMove
                HandleMouseMove()

              Case TriggerType.dragAndDropLeave
                HandleDragLeave()

              Case TriggerType.leavePalette
                Dim leftBucket As Bucket3D = Nothing
                Dim leftActor As Integer = GetLastPickedActor(Me.Engine3D)
                ' The bucket of the last picked actor is unhighlighted only if that actor maps to
                ' a bucket. Interaction is then switched off, and Status does not change.
                If _actorBuckets.TryGetBucket(leftActor, leftBucket) Then
                  UnhighlightBucket(leftBucket)
                End If
                SetInteractionActive(False)

              Case TriggerType.mouseWheel
                SetInteractionActive(True)

            End Select

          ' Both esc and pickPointsEnd fetch the pick results and drop them; only esc also sets
          ' the hint text.
          Case StatusType.PickPoints

            Select Case trigger
              Case TriggerType.esc
                GetPickResults(Engine3D)
                SetHintText(GetHintPanel(Me), GetText(23356))
                Status = StatusType.NotDefined

              Case TriggerType.pickPointsEnd
                GetPickResults(Engine3D)
                Status = StatusType.NotDefined

            End Select

          Case StatusType.PickPoint

            ' One left release ends the single-point pick. Status is reset before the results are
            ' read, and the first three elements go to SetPickedPoint; a shorter result array
            ' throws IndexOutOfRangeException.
            If trigger = TriggerType.leftMouseButtonUp Then
              Dim pickResults(2) As Double
              Status = StatusType.NotDefined
              pickResults = CType(GetPickResults(Engine3D), Double())
              SetPickedPoint(Engine3D, pickResults(0), pickResults(1), pickResults(2))
            End If

          Case StatusType.QuickSelectOpen

            ' The first trigger of any kind ends QuickSelectOpen. The mouse mode goes back to
            ' Viewer when that is the global setting and to Simplebim otherwise.
            If ConfigurationObject.MouseModeValueGlobal <> MouseModeType.Viewer Then
              SetMouseMode(Engine3D, MouseModeType.Simplebim)
            Else
              SetMouseMode(Engine3D, MouseModeType.Viewer)
            End If
            Status = StatusType.NotDefined

          Case StatusType.ContextMenu

            ' leaveContextMenu, enterWindow or esc closes the menu. _navigating is cleared here as
            ' well, since Navigate can reach ContextMenu with the flag still set.
            If trigger = TriggerType.leaveContextMenu Or trigger = TriggerType.enterWindow Or trigger = TriggerType.esc Then
              _navigating = False
              Status = StatusType.NotDefined
              CloseDropDown(GetContextMenu(Me))
            End If

          Case StatusType.RightDownDoNothing

            ' Entered only from RightDown after a move, this state swallows everything until the
            ' right button is released, so no context menu opens after a right-drag.
            If trigger = TriggerType.rightMouseButtonUp Then
              Status = StatusType.NotDefined
            End If

          Case StatusType.PickBIMBANGPOINT

            ' Works like PickPoint, but the point goes to the bucket of the last picked actor. If
            ' that actor has no bucket, the pick is consumed and nothing is stored.
            If trigger = TriggerType.leftMouseButtonUp Then
              Dim bbpResults(2) As Double
              Dim bbpBucket As Bucket3D = Nothing
              Status = StatusType.NotDefined
              bbpResults = CType(GetPickResults(Engine3D), Double())
              Dim bbpActor As Integer = GetLastPickedActor(Me.Engine3D)
              If _actorBuckets.TryGetBucket(bbpActor, bbpBucket) Then
                SetBucketPoint(bbpBucket, bbpResults(0), bbpResults(1), bbpResults(2))
              End If
            End If

          Case StatusType.RightDown

            ' Trace: rightMouseButtonDown gives RightDown. A release without moving opens the
            ' context menu and gives ContextMenu, while a move first gives RightDownDoNothing, and
            ' the later release only returns to NotDefined.
            Select Case trigger
              Case TriggerType.mouseMove
                _navigating = False
                Status = StatusType.RightDownDoNothing

              Case TriggerType.rightMouseButtonUp
                ShowContextMenu(Me)
                Status = StatusType.ContextMenu

            End Select

          Case StatusType.EditClippingPlanes

            Select Case trigger
              Case TriggerType.editClippingPlanesEnd
                ' editClippingPlanesEnd and esc do the same thing, except that the end first calls
                ' HotTrackActor with 0, 0. Both pick at the cursor and, when the last picked
                ' actor's selection state is 0, select actor 0, then return to NotDefined.
                HotTrackActor(_actorBuckets, 0, 0)
                PickAtCursor(Me.Engine3D)
                Dim endActor As Integer = GetLastPickedActor(Me.Engine3D)
                If ActorSelectionState(_actorBuckets, endActor) = 0 Then
                  SelectActor(_actorBuckets, 0)
                End If
                Status = StatusType.NotDefined

              ' Until the end or esc, a left release selects the last picked actor, a left press
              ' toggles its selection, and hot tracking highlights the actor under the cursor.
              Case TriggerType.leftMouseButtonUp
                Dim upActor As Integer = GetLastPickedActor(Me.Engine3D)
                SelectActor(_actorBuckets, upActor)

              Case TriggerType.leftMouseButtonDown
                Dim downActor As Integer = GetLastPickedActor(Me.Engine3D)
                ToggleActorSelection(_actorBuckets, downActor)

              Case TriggerType.hotTracked
                Dim hotActor As Integer = PickActorAtCursor(Me.Engine3D)
                HighlightActor(Me.Engine3D, hotActor)
                HotTrackActor(_actorBuckets, hotActor, trackingValue)

              Case TriggerType.esc
                PickAtCursor(Me.Engine3D)
                Dim escActor As Integer = GetLastPickedActor(Me.Engine3D)
                If ActorSelectionState(_actorBuckets, escActor) = 0 Then
                  SelectActor(_actorBuckets, 0)
                End If
                Status = StatusType.NotDefined

            End Select

          Case StatusType.PickClippingPlanes

            Select Case trigger
              Case TriggerType.leftMouseButtonUp
                Dim clipResults(6) As Double
                ' The result holds at least six values: elements 0 to 2 are a point on the plane
                ' and 3 to 5 its normal.
                clipResults = CType(GetClippingPickResults(Engine3D), Double())
                Dim planePoint As Vector3 = New Vector3(clipResults(0), clipResults(1), clipResults(2))
                Dim planeNormal As Vector3 = New Vector3(clipResults(3), clipResults(4), clipResults(5))
                Dim clipActor As Integer = GetLastPickedActor(Me.Engine3D)
                ' A point exactly at the origin is taken as no hit: picking is reset, the actor is
                ' released and Status stays PickClippingPlanes so the user can click again. For
                ' example, results 0, 0, 0, 0, 0, 1 take this branch and add no plane. If
                ' TryAddClippingPlane returns False, nothing else happens and Status also stays.
                If VectorX(planePoint) = 0 AndAlso VectorY(planePoint) = 0 AndAlso VectorZ(planePoint) = 0 Then
                  ResetPicking(Engine3D)
                  ReleaseActor(Engine3D, clipActor)
                ElseIf TryAddClippingPlane(_actorBuckets, 0, String.Empty, planePoint, planeNormal) Then
                  ApplyClippingPlanes(_actorBuckets, 0)
                  ' _updatingPanels is true only while the clipping panel may be shown; the
                  ' properties panel is shown after the flag is reset.
                  _updatingPanels = True
                  If Not IsPanelVisible(GetClippingPanel(Me)) Then
                    SetPanelVisible(GetClippingPanel(Me), True)
                  End If
                  _updatingPanels = False
                  If Not IsPanelVisible(GetPropertiesPanel(Me)) Then
                    SetPanelVisible(GetPropertiesPanel(Me), True)
                  End If
                  Status = StatusType.NotDefined
                  RefreshRenderer(Me.Engine3D)
                End If

              ' Esc leaves without a plane; the pending clipping results are read and dropped.
              Case TriggerType.esc
                Status = StatusType.NotDefined
                GetClippingPickResults(Engine3D)

            End Select

          Case StatusType.Navigate

            ' Navigation ends on doNothing or on a left or middle release. contextMenu switches to
            ' ContextMenu without clearing _navigating; closing the menu clears it.
            Select Case trigger
              Case TriggerType.doNothing
                _navigating = False
                Status = StatusType.NotDefined

              Case TriggerType.leftMouseButtonUp
                _navigating = False
                Status = StatusType.NotDefined

              Case TriggerType.middleMouseButtonUp
                _navigating = False
                Status = StatusType.NotDefined

              Case TriggerType.contextMenu
                Status = StatusType.ContextMenu
                ShowContextMenu(Me)

            End Select

          Case StatusType.PickActor

            Select Case trigger
              ' Moving with the left button down turns the press into a navigation drag, so the
              ' release is not handled as a pick.
              Case TriggerType.mouseMove
                BeginNavigation()
                _navigating = True
                Status = StatusType.Navigate
                If Shoot Then
                End If

              Case TriggerType.leftMouseButtonUp
                Dim clickedBucket As Bucket3D = Nothing
                ' A click first closes any active tool. When clipping planes are on and the
                ' clicked actor has a non-zero selection state, actor 0 is selected before the
                ' clicked actor is highlighted.
                If GetActiveTool(Me) IsNot Nothing Then
                  CloseTool(GetActiveTool(Me))
                  SetActiveTool(Me, Nothing)
                End If
                Dim clickedActor As Integer = PickActorAtCursor(Me.Engine3D)
                If ClippingPlanes AndAlso ActorSelectionState(_actorBuckets, clickedActor) <> 0 Then
                  SelectActor(_actorBuckets, 0)
                End If
                HighlightActor(Me.Engine3D, clickedActor)
                If _actorBuckets.TryGetBucket(clickedActor, clickedBucket) Then
                  ' In Shoot mode the bucket is shot only if CanShoot allows it, and it is not
                  ' selected; otherwise it is selected and the selection is refreshed.
                  If Shoot Then
                    If CanShoot(clickedBucket) Then
                      ShootBucket(clickedBucket)
                    End If
                  Else
                    SelectBucket(clickedBucket)
                    RefreshSelection()
                  End If
                End If
                ' The release returns to NotDefined also after a click on empty space.
                Status = StatusType.NotDefined
                ' The actor is released only after Status has been reset.
                ReleaseActor(Me.Engine3D, clickedActor)

            End Select

        End Select

      Else

        ' The non-viewer table matches the viewer one in Measurement, AreaSelection,
        ' DoDragAndDrop, the point-picking states, QuickSelectOpen, ContextMenu,
        ' EditClippingPlanes and PickClippingPlanes. It differs in NotDefined, RightDown,
        ' RightDownDoNothing, Navigate and PickActor.
        Select Case Status

          Case StatusType.Measurement

            Select Case trigger
              Case TriggerType.measurementEnd
                Status = StatusType.NotDefined
                SetMeasuring(Engine3D, False)

              Case TriggerType.measurementCreated
                Dim measuredActor As Integer = GetLastPickedActor(Me.Engine3D)
                AddMeasurement(_actorBuckets, measuredActor, measurementText)

              Case TriggerType.esc

            End Select

          Case StatusType.AreaSelection

            Select Case trigger
              Case TriggerType.areaSelection
                Status = StatusType.NotDefined
                ApplyAreaSelection(actorIds)
                SetStatusText(GetStatusPanel(Me), GetText(20558))

              Case TriggerType.esc
                Status = StatusType.NotDefined
                SetStatusText(GetStatusPanel(Me), GetText(20558))

            End Select

          Case StatusType.DoDragAndDrop

            If trigger = TriggerType.dragAndDropEnded Or trigger = TriggerType.dragAndDropLeave Then
              Status = StatusType.NotDefined
            End If

          Case StatusType.NotDefined

            Select Case trigger
              Case TriggerType.leftMouseButtonDown
                ' Unlike the viewer table, a left press here does not call SetInteractionActive.
                Status = StatusType.PickActor

              Case TriggerType.quickSelectOpen
                SetMouseMode(Engine3D, MouseModeType.Simplebim)
                Status = StatusType.QuickSelectOpen

              Case TriggerType.middleMouseButtonDown
                SetInteractionActive(True)
                If GetModifierKeys() = Keys.Shift Or GetModifierKeys() = Keys.ShiftKey Then
                  BeginNavigation()
                End If
                _navigating = True
                Status = StatusType.Navigate

              Case TriggerType.pickPointStart
                Status = StatusType.PickPoint
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                StartPointPicking(Engine3D)

              Case TriggerType.pickPointsStart
                Status = StatusType.PickPoints
                If HasPickedPoints(Me) Then
                  ClearPickedPoints(Me)
                End If
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                StartPointPicking(Engine3D)

              Case TriggerType.pickBBPointStart
                Status = StatusType.PickBIMBANGPOINT
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                StartPointPicking(Engine3D)

              Case TriggerType.pickClippingPlaneStart
                Status = StatusType.PickClippingPlanes
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                ResetPicking(Engine3D)

              Case TriggerType.editClippingPlanesStart
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                SetInteractionActive(True)
                ShowClippingHandles(Me.Engine3D)
                Status = StatusType.EditClippingPlanes

              Case TriggerType.measurementStart
                Status = StatusType.Measurement
                ClearActorHighlights(_actorBuckets, Me.Engine3D)
                SetMeasuring(Engine3D, True)

              Case TriggerType.rightMouseButtonDown
                SetInteractionActive(True)
                Status = StatusType.RightDown

              Case TriggerType.hotTracked
                If IsHotTrackingEnabled(ConfigurationObject) Then
                  HandleHotTracked(trackingValue)
                End If

              Case TriggerType.mouseMove
                HandleMouseMove()

              Case TriggerType.dragAndDropLeave
                HandleDragLeave()

              Case TriggerType.leavePalette
                Dim leftBucket As Bucket3D = Nothing
                Dim leftActor As Integer = GetLastPickedActor(Me.Engine3D)
                If _actorBuckets.TryGetBucket(leftActor, leftBucket) Then
                  UnhighlightBucket(leftBucket)
                End If
                SetInteractionActive(False)

              Case TriggerType.mouseWheel
                SetInteractionActive(True)

            End Select

          Case StatusType.PickPoints

            Select Case trigger
              Case TriggerType.esc
                GetPickResults(Engine3D)
                SetHintText(GetHintPanel(Me), GetText(23356))
                Status = StatusType.NotDefined

              Case TriggerType.pickPointsEnd
                GetPickResults(Engine3D)
                Status = StatusType.NotDefined

            End Select

          Case StatusType.PickPoint

            If trigger = TriggerType.leftMouseButtonUp Then
              Dim pickResults(2) As Double
              Status = StatusType.NotDefined
              pickResults = CType(GetPickResults(Engine3D), Double())
              SetPickedPoint(Engine3D, pickResults(0), pickResults(1), pickResults(2))
            End If

          Case StatusType.QuickSelectOpen

            If ConfigurationObject.MouseModeValueGlobal <> MouseModeType.Viewer Then
              SetMouseMode(Engine3D, MouseModeType.Simplebim)
            Else
              SetMouseMode(Engine3D, MouseModeType.Viewer)
            End If
            Status = StatusType.NotDefined

          Case StatusType.ContextMenu

            If trigger = TriggerType.leaveContextMenu Or trigger = TriggerType.enterWindow Or trigger = TriggerType.esc Then
              _navigating = False
              Status = StatusType.NotDefined
              CloseDropDown(GetContextMenu(Me))
            End If

          ' No transition in this table sets RightDownDoNothing, and it handles no trigger here.
          Case StatusType.RightDownDoNothing

          Case StatusType.PickBIMBANGPOINT

            If trigger = TriggerType.leftMouseButtonUp Then
              Dim bbpResults(2) As Double
              Dim bbpBucket As Bucket3D = Nothing
              Status = StatusType.NotDefined
              bbpResults = CType(GetPickResults(Engine3D), Double())
              Dim bbpActor As Integer = GetLastPickedActor(Me.Engine3D)
              If _actorBuckets.TryGetBucket(bbpActor, bbpBucket) Then
                SetBucketPoint(bbpBucket, bbpResults(0), bbpResults(1), bbpResults(2))
              End If
            End If

          Case StatusType.RightDown

            Select Case trigger
              Case TriggerType.mouseMove
                ' Unlike the viewer table, a right-drag here starts navigation. With Shift or
                ' Control held (each tested as the flag and as the key code), the state still
                ' becomes Navigate, but BeginNavigation is not called.
                If Not (GetModifierKeys() = Keys.Shift Or GetModifierKeys() = Keys.ShiftKey Or GetModifierKeys() = Keys.Control Or GetModifierKeys() = Keys.ControlKey) Then
                  BeginNavigation()
                End If
                _navigating = True
                Status = StatusType.Navigate

              Case TriggerType.rightMouseButtonUp
                ShowContextMenu(Me)
                Status = StatusType.ContextMenu

            End Select

          Case StatusType.EditClippingPlanes

            Select Case trigger
              Case TriggerType.editClippingPlanesEnd
                HotTrackActor(_actorBuckets, 0, 0)
                PickAtCursor(Me.Engine3D)
                Dim endActor As Integer = GetLastPickedActor(Me.Engine3D)
                If ActorSelectionState(_actorBuckets, endActor) = 0 Then
                  SelectActor(_actorBuckets, 0)
                End If
                Status = StatusType.NotDefined

              Case TriggerType.leftMouseButtonUp
                Dim upActor As Integer = GetLastPickedActor(Me.Engine3D)
                SelectActor(_actorBuckets, upActor)

              Case TriggerType.leftMouseButtonDown
                Dim downActor As Integer = GetLastPickedActor(Me.Engine3D)
                ToggleActorSelection(_actorBuckets, downActor)

              Case TriggerType.hotTracked
                Dim hotActor As Integer = PickActorAtCursor(Me.Engine3D)
                HighlightActor(Me.Engine3D, hotActor)
                HotTrackActor(_actorBuckets, hotActor, trackingValue)

              Case TriggerType.esc
                PickAtCursor(Me.Engine3D)
                Dim escActor As Integer = GetLastPickedActor(Me.Engine3D)
                If ActorSelectionState(_actorBuckets, escActor) = 0 Then
                  SelectActor(_actorBuckets, 0)
                End If
                Status = StatusType.NotDefined

            End Select

          Case StatusType.PickClippingPlanes

            Select Case trigger
              Case TriggerType.leftMouseButtonUp
                Dim clipResults(6) As Double
                clipResults = CType(GetClippingPickResults(Engine3D), Double())
                Dim planePoint As Vector3 = New Vector3(clipResults(0), clipResults(1), clipResults(2))
                Dim planeNormal As Vector3 = New Vector3(clipResults(3), clipResults(4), clipResults(5))
                Dim clipActor As Integer = GetLastPickedActor(Me.Engine3D)
                If VectorX(planePoint) = 0 AndAlso VectorY(planePoint) = 0 AndAlso VectorZ(planePoint) = 0 Then
                  ResetPicking(Engine3D)
                  ReleaseActor(Engine3D, clipActor)
                ElseIf TryAddClippingPlane(_actorBuckets, 0, String.Empty, planePoint, planeNormal) Then
                  ApplyClippingPlanes(_actorBuckets, 0)
                  _updatingPanels = True
                  If Not IsPanelVisible(GetClippingPanel(Me)) Then
                    SetPanelVisible(GetClippingPanel(Me), True)
                  End If
                  _updatingPanels = False
                  If Not IsPanelVisible(GetPropertiesPanel(Me)) Then
                    SetPanelVisible(GetPropertiesPanel(Me), True)
                  End If
                  Status = StatusType.NotDefined
                  RefreshRenderer(Me.Engine3D)
                End If

              Case TriggerType.esc
                Status = StatusType.NotDefined
                GetClippingPickResults(Engine3D)

            End Select

          Case StatusType.Navigate

            Select Case trigger
              Case TriggerType.doNothing
                _navigating = False
                Status = StatusType.NotDefined

              ' Here navigation ends on a right release instead of a left release, matching the
              ' right-drag that starts it from RightDown.
              Case TriggerType.rightMouseButtonUp
                _navigating = False
                Status = StatusType.NotDefined

              Case TriggerType.middleMouseButtonUp
                _navigating = False
                Status = StatusType.NotDefined

              Case TriggerType.contextMenu
                Status = StatusType.ContextMenu
                ShowContextMenu(Me)

            End Select

          Case StatusType.PickActor

            Select Case trigger
              ' A move during a left press ends actor picking and returns to NotDefined, so the
              ' following release is not handled as a click. In Shoot mode the move is ignored and
              ' the release still picks.
              Case TriggerType.mouseMove
                If Not Shoot Then
                  EndActorPicking()
                  Status = StatusType.NotDefined
                End If

              Case TriggerType.leftMouseButtonUp
                ' Same as the viewer click, except that an active tool is not closed first.
                Dim clickedBucket As Bucket3D = Nothing
                Dim clickedActor As Integer = PickActorAtCursor(Me.Engine3D)
                If ClippingPlanes AndAlso ActorSelectionState(_actorBuckets, clickedActor) <> 0 Then
                  SelectActor(_actorBuckets, 0)
                End If
                HighlightActor(Me.Engine3D, clickedActor)
                If _actorBuckets.TryGetBucket(clickedActor, clickedBucket) Then
                  If Shoot Then
                    If CanShoot(clickedBucket) Then
                      ShootBucket(clickedBucket)
                    End If
                  Else
                    SelectBucket(clickedBucket)
                    RefreshSelection()
                  End If
                End If
                Status = StatusType.NotDefined
                ReleaseActor(Me.Engine3D, clickedActor)

            End Select

        End Select

      End If

      ' Reached by every call that passes the guards, including triggers the current Status
      ' ignores.
      Return Status

    End Function

End Class
End Namespace
