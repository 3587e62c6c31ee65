' Event handlers for a schedule view inside a partial user control. A track bar scrubs the
' timeline and scrolls the visible range when its thumb reaches either end. The mouse wheel and a
' zoom track bar step through PlaybackState levels, and the interval label follows the zoom track
' bar. Appointment clicks, owner changes and grid selections collect the row views of their bound
' Task objects and pass them on as a selection, and a drop from the player creates tasks. State,
' IsInitialized and _timelineDate are shared with the rest of the class.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinSchedule

Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Public Class ControlCMovie
    Inherits UserControl

    Private Sub OnTimelineDateChanged(ByVal o As Object, ByVal s As EventArgs) Handles utbTimeline.ValueChanged
        Dim i As Integer
        Dim d As DateTime
        ' Scroll step in minutes for each zoom level; any state not listed falls back to 15.
        Select Case State
            Case PlaybackState.Min_10s_1x
                i = 15
            Case PlaybackState.Min_1
                i = 30
            Case PlaybackState.Min_2
                i = 60
            Case PlaybackState.Min_5
                i = 240
            Case PlaybackState.Min_15
                i = 480
            Case PlaybackState.Min_30
                i = 1440
            Case PlaybackState.Hour_1
                i = 10080
            Case PlaybackState.Hour_4
                i = 40320
            Case PlaybackState.Hour_8
                i = 120960
            Case PlaybackState.Day_1
                i = 241920
            Case PlaybackState.Week_1
                i = 483840
            Case Else
                i = 15
        End Select
        ' At either end of the track bar, the visible range is shifted by i minutes from its
        ' current start, and the thumb is moved one step back inside the range. For example, with
        ' State at Min_1 and a visible start of 09:00, the view is asked to show 09:30.
        If utbTimeline.Value = utbTimeline.MaxValue Then
            d = utvMain.VisibleDateTimeRange.StartDateTime.AddMinutes(i)
            utvMain.EnsureDateTimeVisible(d)
            utbTimeline.Value = utbTimeline.MaxValue - 1
        ElseIf utbTimeline.Value = utbTimeline.MinValue Then
            utvMain.EnsureDateTimeVisible(utvMain.VisibleDateTimeRange.StartDateTime.AddMinutes(-i))
            utbTimeline.Value = utbTimeline.MinValue + 1
        End If
        ' The date editor is only updated when a date can be read at the cursor; otherwise it
        ' keeps its previous value.
        If TryGetDateAtCursor(_timelineDate) Then
            udteTimeline.Value = _timelineDate
        End If
    End Sub

    ''' <summary>
    ''' A positive wheel delta moves to the next coarser level and anything else, including zero, to
    ''' the next finer one. Week_1 and Min_10s_1x stay where they are at the ends, and an unknown
    ''' state resets to Min_30.
    ''' </summary>
    Private Sub OnMouseWheelZoom(ByVal o As Object, ByVal s As MouseEventArgs)
        ' UpdateIntervalLabel calls RefreshAdditionalIntervals only while this flag is False, so
        ' holding it True keeps that call from repeating the refresh done below.
        IsInitialized = True
        If s.Delta > 0 Then
            Select Case State
                Case PlaybackState.Min_10s_1x
                    State = PlaybackState.Min_1
                Case PlaybackState.Min_1
                    State = PlaybackState.Min_2
                Case PlaybackState.Min_2
                    State = PlaybackState.Min_5
                Case PlaybackState.Min_5
                    State = PlaybackState.Min_15
                Case PlaybackState.Min_15
                    State = PlaybackState.Min_30
                Case PlaybackState.Min_30
                    State = PlaybackState.Hour_1
                Case PlaybackState.Hour_1
                    State = PlaybackState.Hour_4
                Case PlaybackState.Hour_4
                    State = PlaybackState.Hour_8
                Case PlaybackState.Hour_8
                    State = PlaybackState.Day_1
                Case PlaybackState.Day_1
                    State = PlaybackState.Week_1
                Case PlaybackState.Week_1
                    State = PlaybackState.Week_1
                Case Else
                    State = PlaybackState.Min_30
            End Select
        Else
            Select Case State
                Case PlaybackState.Min_10s_1x
                    State = PlaybackState.Min_10s_1x
                Case PlaybackState.Min_1
                    State = PlaybackState.Min_10s_1x
                Case PlaybackState.Min_2
                    State = PlaybackState.Min_1
                Case PlaybackState.Min_5
                    State = PlaybackState.Min_2
                Case PlaybackState.Min_15
                    State = PlaybackState.Min_5
                Case PlaybackState.Min_30
                    State = PlaybackState.Min_15
                Case PlaybackState.Hour_1
                    State = PlaybackState.Min_30
                Case PlaybackState.Hour_4
                    State = PlaybackState.Hour_1
                Case PlaybackState.Hour_8
                    State = PlaybackState.Hour_4
                Case PlaybackState.Day_1
                    State = PlaybackState.Hour_8
                Case PlaybackState.Week_1
                    State = PlaybackState.Day_1
                Case Else
                    State = PlaybackState.Min_30
            End Select
        End If
        RefreshAdditionalIntervals()
        ' The track bar is set after the refresh, so the label handler sees the new State.
        UltraTrackBarZoom.Value = State
        IsInitialized = False
    End Sub

    ''' <summary>
    ''' Sets the track bar range first, then places the thumb within it.
    ''' </summary>
    Private Sub HandleControlLoad(ByVal o As Object, ByVal s As EventArgs)
        UpdateTrackBarRange()
        UpdateTimelineThumb()
    End Sub

    Private Sub UpdateIntervalLabel(ByVal o As Object, ByVal s As EventArgs) Handles UltraTrackBarZoom.ValueChanged
        ' Converts the track bar value to State, then picks the label text for it. Hour_8 and
        ' Week_1 get their text through GetLocalizedText rather than KeyLookup.
        State = CType(UltraTrackBarZoom.Value, PlaybackState)
        Select Case UltraTrackBarZoom.Value
            Case PlaybackState.Min_10s_1x
                ulblInterval.Text = Localization.KeyLookup.GetString(2500)
            Case PlaybackState.Min_1
                ulblInterval.Text = Localization.KeyLookup.GetString(2524)
            Case PlaybackState.Min_2
                ulblInterval.Text = Localization.KeyLookup.GetString(2548)
            Case PlaybackState.Min_5
                ulblInterval.Text = Localization.KeyLookup.GetString(2568)
            Case PlaybackState.Min_15
                ulblInterval.Text = Localization.KeyLookup.GetString(2592)
            Case PlaybackState.Min_30
                ulblInterval.Text = Localization.KeyLookup.GetString(2618)
            Case PlaybackState.Hour_1
                ulblInterval.Text = Localization.KeyLookup.GetString(2636)
            Case PlaybackState.Hour_4
                ulblInterval.Text = Localization.KeyLookup.GetString(2656)
            Case PlaybackState.Hour_8
                ulblInterval.Text = CStr(GetLocalizedText(2678))
            Case PlaybackState.Day_1
                ulblInterval.Text = Localization.KeyLookup.GetString(2704)
            Case PlaybackState.Week_1
                State = PlaybackState.Week_1
                ulblInterval.Text = CStr(GetLocalizedText(2730))
            Case Else
                ' An unlisted value resets State to Min_30 and shows its label, but the track bar
                ' value itself is not changed.
                State = PlaybackState.Min_30
                ulblInterval.Text = Localization.KeyLookup.GetString(2618)
        End Select
        If Not IsInitialized Then RefreshAdditionalIntervals()
        ' The range is recomputed on every zoom change, whether or not the intervals were
        ' refreshed.
        UpdateTrackBarRange()
    End Sub

    Private Sub OnStartDateChanged(ByVal o As Object, ByVal s As EventArgs) Handles udteTimeline.AfterExitEditMode
        ' Scrolls the view to the date the user typed once the editor leaves edit mode.
        utvMain.EnsureDateTimeVisible(CDate(udteTimeline.Value))
    End Sub

    Private Sub OnAppointmentClick(ByVal o As Object, ByVal s As MouseEventArgs)
        Dim item As Appointment = utvMain.AppointmentFromPoint(New Point(s.X, s.Y))
        ' Acts only when the clicked appointment is bound to a Task.
        If item Is Nothing OrElse item.BindingListObject Is Nothing OrElse Not TypeOf item.BindingListObject Is Task Then
            Exit Sub
        End If
        Dim added As DataModelView.RowViewCollection = New DataModelView.RowViewCollection()
        ' Gathers the row views of every selected appointment, not just the clicked one. The loop
        ' reuses item, and each selected appointment is cast to Task.
        For Each item In GetCalendarInfo().SelectedAppointments
            Dim t As Task = CType(item.BindingListObject, Task)
            added.Merge(t.GetRowViews())
        Next
        ApplySelection(added)
    End Sub

    Private Sub OnAppointmentEnteringEditMode(ByVal o As Object, ByVal s As AppointmentEnteringEditModeEventArgs)
        ' Editing is cancelled whenever CheckPendingState returns False for the current movie
        ' settings.
        If Not CheckPendingState(GetMovieSettings()) Then s.Cancel = True
    End Sub

    Private Sub OnActiveOwnerChanged(ByVal o As Object, ByVal s As ActiveOwnerChangedEventArgs)
        Dim added As DataModelView.RowViewCollection = New DataModelView.RowViewCollection()
        ' The event args are cast to AfterActiveOwnerChangedEventArgs. Every appointment owned by
        ' the new active owner contributes its row views to the selection.
        For Each app As Appointment In GetOwnedAppointments(CType(s, AfterActiveOwnerChangedEventArgs).NewActiveOwner)
            Dim t As Task = CType(app.BindingListObject, Task)
            added.Merge(t.GetRowViews())
        Next
        ApplySelection(added)
    End Sub

    Private Sub OnTimelineDragEnter(ByVal o As Object, ByVal s As DragEventArgs)
        ' When editing is not allowed, the drag effect is left unchanged.
        If GetMovieSettings().AllowEditing() Then
            Dim d As DragDropWrapper = SingleModelPlayer.GetDragDropWrapper(s.Data)
            If d Is Nothing Then s.Effect = DragDropEffects.None : Exit Sub
            If d.HasRowCollection Then
                ' Only row collections are accepted, as a link; missing wrappers and other
                ' payloads are refused.
                s.Effect = DragDropEffects.Link
            Else
                s.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub OnTimelineDragDrop(ByVal o As Object, ByVal s As DragEventArgs)
        Dim owner As Owner = Nothing
        Dim draggedStartDate As DateTime? = Nothing
        Dim newStartDate As DateTime? = Nothing
        If GetMovieSettings().AllowEditing() Then
            ' The drop point arrives in screen coordinates and is converted to client coordinates
            ' to find the owner and the date.
            owner = utvMain.OwnerFromPoint(utvMain.PointToClient(New Point(s.X, s.Y)))
            If owner IsNot Nothing Then
                draggedStartDate = utvMain.DateTimeFromPoint(utvMain.PointToClient(New Point(s.X, s.Y)))
                Dim d As DragDropWrapper = SingleModelPlayer.GetDragDropWrapper(s.Data)
                ' Group collections are checked before row collections. For groups, the calendar
                ' data is refreshed before the grouped tasks are created from it.
                If d.HasGroupCollection Then
                    RefreshCalendarData(_calendarData)
                    CreateGroupedTasks(d.GroupCollection, draggedStartDate, Nothing, newStartDate)
                ElseIf d.HasRowCollection Then
                    AddTasks(GetDragRowCollection(d), draggedStartDate, owner)
                End If
            End If
            ' Bindings and the swimlane menu are rebuilt whenever editing is allowed, even if
            ' nothing was dropped onto an owner.
            RefreshBindings()
            BuildSwimlaneMenu()
            ' The view scrolls only if newStartDate has a value after the calls above.
            If newStartDate.HasValue Then
                utvMain.EnsureDateTimeVisible(newStartDate.Value)
            End If
        End If
    End Sub

    Private Sub ReportTaskResult(ByVal o As Task)
        ' Shows the task in the task editor grid under a localized caption.
        BindGridData(GetTaskItemEditor(Me), o, Localization.KeyLookup.GetString(2750))
    End Sub

    Private Sub OnGridSelectionChanged(ByVal o As Object, ByVal s As AfterSelectChangeEventArgs) Handles UltraGridTaskItemEditor.AfterSelectChange
        Dim coll As New DataModelView.RowViewCollection
        For Each row As UltraGridRow In UltraGridTaskItemEditor.Selected.Rows
            ' Rows not bound to a Task, and tasks without row views, are skipped.
            If row.ListObject IsNot Nothing AndAlso TypeOf row.ListObject Is Task Then
                Dim tir As Task = CType(row.ListObject, Task)
                If Not tir.GetRowViews Is Nothing Then coll.Merge(tir.GetRowViews)
            End If
        Next
        ' If no row views were collected, the player's current selection is left as it is rather
        ' than cleared.
        If coll.Count > 0 Then
            GetPlayer().SetRowViewSelection(coll)
        End If
    End Sub
End Class
End Namespace
