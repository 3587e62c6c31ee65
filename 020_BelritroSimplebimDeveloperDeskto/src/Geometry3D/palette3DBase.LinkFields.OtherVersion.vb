' Turns engine and window input into calls on `StateMachine`, each input mapped to its own
' `TriggerType`. All forwards pass 0, Nothing and an empty string, except hot-tracking, which
' passes the tracked key, and area selection, which passes the array of keys. Drag and key
' handlers do nothing while `_scrollBusy` is set. `LoadData` rebuilds the buckets and legend from
' the model view. The key handler also copies the viewer to the clipboard and starts the timers
' used for fly mode.
Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Simplebim.Core.DataCube
Imports Simplebim.Core.DataCube.Tables
Imports Simplebim.Core.DC.Gws
Imports Simplebim.Core.Math
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.Events.Input
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.LinkFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Both Engine3D and ModelView must be set; otherwise the method prints an empty debug line and
    ''' returns without loading. A successful load resets `_nullModelKey` to 0 and clears the
    ''' `_unloaded` flag.
    ''' </summary>
    Private Sub LoadData()
        If Me.Engine3D Is Nothing Then
            Debug.Print(String.Empty)
            Exit Sub
        End If
        If Me.ModelView Is Nothing Then
            Debug.Print(String.Empty)
            Exit Sub
        End If
        Me._nullModelKey = 0
        Me._unloaded = False
        ' Colors and transparencies are read first. The buckets are then rebuilt from the current
        ' bucket type, title, label, element and view settings, and the legend is updated from the
        ' result before the engine redraws.
        Me.GetColorsAndTransparencysFromModelView()
        Me._bucketManager.Refresh(Me._bucketType, Me._showTitles, Me._showLabels, CType(Me.Engine3D, I3DComponent), Me._infraElements, Me._factGroupLinks, Me._defaultBucketName, Me._currentViewName, False)
        Me.UpdateBucketLegend()
        Me.Engine3D.Refresh()
    End Sub

    ''' <summary>
    ''' The picked object id is passed on unchanged.
    ''' </summary>
    Private Sub EngineWasMousePick(thisObjectID As Integer)
        Me.OnMousePick(thisObjectID)
    End Sub

    Private Sub Palette3D_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If Me._scrollBusy Then
            Exit Sub
        End If

        ' The drag is processed first, and only then is the state machine told a drag has entered.
        Me.ProcessDragEnter(sender, e)

        Me.StateMachine(TriggerType.dragAndDropEnter, 0, Nothing, String.Empty)
    End Sub

    Private Sub Palette3D_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If Me._scrollBusy Then
            Exit Sub
        End If

        ' After the drop, the state machine receives doNothing, and a visible title control is
        ' hidden.
        Me.ProcessDragDrop(sender, e)

        Me.StateMachine(TriggerType.doNothing, 0, Nothing, String.Empty)

        If Me.TitleControl.Visible Then
            Me.HideTitleControl()
        End If
    End Sub

    ''' <summary>
    ''' A click matters only in Viewer mouse mode while an actor is being picked. The picker is then
    ''' disposed and released, and any other mode or status is left as it was.
    ''' </summary>
    Private Sub MeOrM_mouseWasClicked()
        If Me.ConfigurationObject.MouseModeType = palette3DBase.MouseModeType.Viewer Then

            If Me.GetCurrentStatus() = StatusType.PickActor Then
                If Me.ActorPicker IsNot Nothing Then
                    Me.ActorPicker.Dispose()
                End If
                Me.ActorPicker = Nothing
            End If

        End If
    End Sub

    Private Sub Palette3D_KeyDown(ByVal keyCode As Integer)
        If Me._scrollBusy Then
            Exit Sub
        End If

        ' With clipping planes on, holding Shift starts clipping-plane editing. Otherwise the
        ' modifier key is handled normally.
        If keyCode = 0 OrElse keyCode = 16 OrElse keyCode = 17 Then  ' None, Shift, Strg

            If Me.ClippingPlanes Then
                ' `ModifierKeys` must equal Shift exactly, so Shift+Ctrl does not start
                ' clipping-plane editing.
                If Control.ModifierKeys = Keys.Shift OrElse Control.ModifierKeys = Keys.ShiftKey Then
                    Me.StateMachine(TriggerType.editClippingPlanesStart, 0, Nothing, String.Empty)
                End If
            Else
                Me.HandleModifierKey()
            End If

        ElseIf keyCode = 99 Then

            Me.Engine3D.Viewer.CopyToClipboard()

        ElseIf keyCode = 3 Then

            ' Code 99 copies at once, while code 3 copies only when Control alone is held.
            If Control.ModifierKeys = Keys.Control OrElse Control.ModifierKeys = Keys.ControlKey Then
                Me.Engine3D.Viewer.CopyToClipboard()
            End If

        ElseIf keyCode = 37 Then  'Arrow left

            ' In fly mode, each arrow key gets its own 100 ms timer, created once. While that
            ' timer field is set, repeated presses of the same key do nothing.
            If Me.Fly Then
                If Me.LeftTimer Is Nothing Then
                    stw = New Stopwatch()
                    stw.Start()
                    Me.LeftTimer = New System.Timers.Timer()
                    Me.LeftTimer.Interval = 100
                    Me.LeftTimer.Start()
                    Me.LeftTimer.SynchronizingObject = Me
                End If
            End If

        ElseIf keyCode = 39 Then  ' Arrow Rigth

            ' The right, up and down keys follow the same pattern with their own timer fields. The
            ' single `stw` stopwatch is shared, so each new timer restarts it.
            If Me.Fly Then
                If Me.RightTimer Is Nothing Then
                    stw = New Stopwatch()
                    stw.Start()
                    Me.RightTimer = New System.Timers.Timer()
                    Me.RightTimer.Interval = 100
                    Me.RightTimer.Start()
                    Me.RightTimer.SynchronizingObject = Me
                End If
            End If

        ElseIf keyCode = 38 Then  ' Arrow Up

            If Me.Fly Then
                If Me.UpTimer Is Nothing Then
                    stw = New Stopwatch()
                    stw.Start()
                    Me.UpTimer = New System.Timers.Timer()
                    Me.UpTimer.Interval = 100
                    Me.UpTimer.Start()
                    Me.UpTimer.SynchronizingObject = Me
                End If
            End If

        ElseIf keyCode = 40 Then  ' Arrow down

            If Me.Fly Then
                If Me.DownTimer Is Nothing Then
                    stw = New Stopwatch()
                    stw.Start()
                    Me.DownTimer = New System.Timers.Timer()
                    Me.DownTimer.Interval = 100
                    Me.DownTimer.Start()
                    Me.DownTimer.SynchronizingObject = Me
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' forwards mouseLeave Message to 3D Engine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MeOrM_Mo_LeavePalette()
        Me.StateMachine(TriggerType.leavePalette, 0, Nothing, String.Empty)
    End Sub

    Private Sub MeOrM_MO_EnterWindow()
        Me.StateMachine(TriggerType.enterWindow, 0, Nothing, String.Empty)
    End Sub

    Private Sub MeOrM_DragAndDropLeave()
        Me.StateMachine(TriggerType.dragAndDropLeave, 0, Nothing, String.Empty)
    End Sub

    ''' <summary>
    ''' Forwards hotTracked message to Exploder Engine
    ''' </summary>
    ''' <param name="viewModelKey"></param>
    ''' <remarks></remarks>
    Private Sub MeOrM_EngineWasHotTrack(ByVal viewModelKey As Integer)
        ' This is the only forward that passes a key, in the second argument.
        Me.StateMachine(TriggerType.hotTracked, viewModelKey, Nothing, String.Empty)
    End Sub

    ''' <summary>
    ''' Forwards EngineWasAreaSelected to Exploder Engine
    ''' </summary>
    ''' <param name="viewModelKeyArr"></param>
    ''' <remarks>viewModelKeyArr = Null if mouse tracks down a up without selecting anything</remarks>
    Private Sub MeOrM_EngineWasAreaSelected(ByVal viewModelKeyArr As Integer())
        ' This is the only forward that passes an array, which may be Nothing, as the remarks
        ' note.
        Me.StateMachine(TriggerType.areaSelection, 0, viewModelKeyArr, String.Empty)
    End Sub

    ''' <summary>
    ''' forwards rightMouseButtonDown to 3D Engine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MeOrM_MO_RightMouseButtonDown()
        Me.StateMachine(TriggerType.rightMouseButtonDown, 0, Nothing, String.Empty)
    End Sub

    Private Sub MeOrM_MO_MiddleMouseButtonUp()
        Me.StateMachine(TriggerType.middleMouseButtonUp, 0, Nothing, String.Empty)
    End Sub

    Private Sub MeOrM_MO_MiddleMouseButtonDown()
        Me.StateMachine(TriggerType.middleMouseButtonDown, 0, Nothing, String.Empty)
    End Sub

    Private Sub MeOrM_MO_RightMouseButtonUp()
        Me.StateMachine(TriggerType.rightMouseButtonUp, 0, Nothing, String.Empty)
    End Sub

    ''' <summary>
    ''' forwards mouseMove to 3D Engine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MeOrM_MO_MouseMove()
        Me.StateMachine(TriggerType.mouseMove, 0, Nothing, String.Empty)
    End Sub

End Class
End Namespace
