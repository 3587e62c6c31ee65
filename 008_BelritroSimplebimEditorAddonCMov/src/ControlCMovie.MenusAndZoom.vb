' Builds the date-property menus, handles zoom and navigation for the schedule view `utvMain`, and
' writes option-control changes back into the movie settings. The task and swimlane menus rebuild
' the whole view the same way: update the settings, call `Clear`, re-import `RowGroups`, refresh
' the bindings, recompute `MaximumOwnersInView`, then repaint. The zoom and timeline helpers read
' `_calendarData` and the view's visible range to pick a trackbar step, a column width and slider
' bounds. Each settings handler writes only while `IsUpdating` is True.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinSchedule

Namespace Belritro.Simplebim.Editor.Addon.CMovie
    Partial Public Class ControlCMovie
        Inherits UserControl

#Region "Views"

        ''' <summary>
        ''' Offers a menu entry only for DateTime properties with Min aggregation that appear in
        ''' every row group. Each property identity is counted across all groups, and only
        ''' identities whose count equals `RowGroups.Count` are kept. For example, with 3 groups, a
        ''' property found in only 2 of them gets no entry. With no row groups, both menus are
        ''' hidden.
        ''' </summary>
        Private Sub BuildSwimlaneMenu()
            ' Both drop-downs are emptied first, so repeated calls do not pile up duplicate
            ' entries or handlers.
            tsmiTaskProperty.DropDownItems.Clear()

            tsmiSwimlaneProperty.DropDownItems.Clear()

            If RowGroups IsNot Nothing AndAlso RowGroups.Count > 0 Then
                tsmiTaskProperty.Visible = True
                tsmiSwimlaneProperty.Visible = True
                ' This leading entry has no `Tag`, so the click handlers take their else branch
                ' and clear the date properties instead of setting one.
                AddHandler tsmiTaskProperty.DropDownItems.Add(Localization.KeyLookup.GetString(2914)).Click, AddressOf OnTaskItemClick
                AddHandler tsmiSwimlaneProperty.DropDownItems.Add(Localization.KeyLookup.GetString(2914)).Click, AddressOf OnSwimlaneItemClick

                Dim counter As Dictionary(Of IdentityBase, Integer) = New Dictionary(Of IdentityBase, Integer)()
                For Each item In RowGroups
                    For Each prop In item.ModelGroup.GroupProperties
                        If prop.Definition.DataType = Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.DateTime AndAlso
                                prop.Definition.AggregationType = Belritro.Simplebim.Developer.Core.DataCube.AggregationType.Min Then
                            If counter.ContainsKey(prop.Definition.Identity) Then
                                counter(prop.Definition.Identity) += 1
                            Else
                                counter.Add(prop.Definition.Identity, 1)
                            End If
                        End If
                    Next
                Next

                For Each item In counter
                    If item.Value = RowGroups.Count Then
                        Dim taskMnu = tsmiTaskProperty.DropDownItems.Add(item.Key.Name)
                        ' The `SourceKey` string stored in `Tag` is what the click handlers pass
                        ' to the settings. Its type must stay `String` for their type check to
                        ' pass.
                        taskMnu.Tag = item.Key.SourceKey
                        AddHandler taskMnu.Click, AddressOf OnTaskItemClick
                        Dim mnu = tsmiSwimlaneProperty.DropDownItems.Add(item.Key.Name)
                        mnu.Tag = item.Key.SourceKey
                        AddHandler mnu.Click, AddressOf OnSwimlaneItemClick
                    End If
                Next
            Else
                tsmiTaskProperty.Visible = False
                tsmiSwimlaneProperty.Visible = False
            End If
        End Sub

        Private Sub OnRefreshClick(sender As Object, e As EventArgs) Handles tsmiClear.Click
            Clear()
        End Sub

        ''' <summary>
        ''' Replaces the task date property with the clicked entry's key, or clears it for an entry
        ''' without a string `Tag`. It then rebuilds the view from `RowGroups`. The rebuild runs
        ''' after the settings change so that `Import` reads the new property.
        ''' </summary>
        Private Sub OnTaskItemClick(ByVal sender As Object, ByVal e As EventArgs)
            If sender IsNot Nothing AndAlso TypeOf sender Is ToolStripItem Then
                Dim tsmiCol = CType(sender, ToolStripItem)
                If tsmiCol.Tag IsNot Nothing AndAlso TypeOf tsmiCol.Tag Is String Then
                    GetMovieSettings().SetTaskDateProperties(Nothing)
                    AddTaskDateProperty(GetMovieSettings(), tsmiCol.Tag.ToString())
                Else
                    GetMovieSettings().SetTaskDateProperties(Nothing)
                End If

                Clear()

                Import(RowGroups, Nothing)

                RefreshBindings()
                UpdateMaximumOwners()

                utvMain.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Same flow as `OnTaskItemClick`, but for the swimlane date property. The settings
        ''' object's own `AddSwimlaneDateProperty` is called after resetting.
        ''' </summary>
        Private Sub OnSwimlaneItemClick(ByVal sender As Object, ByVal e As EventArgs)
            If sender IsNot Nothing AndAlso TypeOf sender Is ToolStripItem Then
                Dim tsmiCol = CType(sender, ToolStripItem)
                If tsmiCol.Tag IsNot Nothing AndAlso TypeOf tsmiCol.Tag Is String Then
                    GetMovieSettings().SetSwimlaneDateProperties(Nothing)
                    GetMovieSettings().AddSwimlaneDateProperty(tsmiCol.Tag.ToString())
                Else
                    GetMovieSettings().SetSwimlaneDateProperties(Nothing)
                End If

                Clear()

                Import(RowGroups, Nothing)

                RefreshBindings()
                UpdateMaximumOwners()

                utvMain.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Updates MaximumOwnersInView property based on number of owners
        ''' and available viewer space.
        ''' </summary>
        Private Sub UpdateMaximumOwners()
            Dim output As Integer

            ' Fits as many owners as `GroupIndex` allows, taking each owner to need its activity
            ' height plus 6 pixels. For example, `GroupIndex` 300 with height 24 gives floor(300 /
            ' 30) = 10. With only 4 owners, the value is capped to 4.
            output = CInt(Math.Floor(GroupIndex / (utvMain.ActivityHeightResolved + 6)))

            If _calendarData.Owners.Count < output Then
                output = _calendarData.Owners.Count
            End If

            utvMain.MaximumOwnersInView = output
        End Sub

        ''' <summary>
        ''' Show start of the earliest task.
        ''' </summary>
        ''' <param name="sender">Message sender</param>
        ''' <param name="e">Event arguments</param>
        Private Sub OnGoToStartClick(sender As Object, e As EventArgs) Handles tsmiShowStart.Click
            Dim task1 As Task
            task1 = Nothing

            ' Scrolling happens only when `_calendarData` reports an earliest appointment. With no
            ' tasks, nothing changes.
            If _calendarData.TryGetEarliestAppointment(task1) Then
                utvMain.EnsureDateTimeVisible(task1.PlannedStartTime, True)
            End If
        End Sub

        ''' <summary>
        ''' Show end of the latest task.
        ''' </summary>
        ''' <param name="sender">Message sender</param>
        ''' <param name="e">Event arguments</param>
        Private Sub OnGoToEndClick(sender As Object, e As EventArgs) Handles tsmiShowEnd.Click
            Dim task1 As Task
            task1 = Nothing

            ' Mirrors the start case, using the latest appointment's planned end time and False as
            ' the second argument.
            If _calendarData.TryGetLatestAppointment(task1) Then
                utvMain.EnsureDateTimeVisible(task1.PlannedEndTime, False)
            End If
        End Sub

        ''' <summary>
        ''' Picks the trackbar zoom step and column width that show the whole task span. The width
        ''' available in `ItemIndex` is first split into 100-pixel columns, giving the minutes each
        ''' such column would cover. The smallest step whose unit holds that many minutes is chosen.
        ''' </summary>
        Private Sub ApplyZoomLevel(sender As Object, e As EventArgs)
            Dim firstTask As Task = Nothing
            Dim lastTask As Task = Nothing
            Dim minWidth As Integer = 100
            Dim maxWidth As Integer = ItemIndex

            If _calendarData.TryGetEarliestAppointment(firstTask) AndAlso _calendarData.TryGetLatestAppointment(lastTask) Then
                Dim columnCount As Integer = CInt(Math.Floor(ItemIndex / minWidth))
                Dim span As TimeSpan = lastTask.PlannedEndTime - firstTask.PlannedStartTime
                ' Example: `ItemIndex` 800 gives 8 columns. A 10-day span is 14400 minutes, so
                ' 14400 / 8 = 1800 minutes per column. That falls in the step-6 band, below 10081.
                Dim minutesPerColumn As Integer = CInt(Math.Round(span.TotalMinutes / columnCount))
                Dim columns As Integer

                ' The bands are half-open. Each upper bound is the step's unit in minutes plus
                ' one, so exactly 15 minutes still maps to step 0. The units run 15, 30, 60, 240,
                ' 480, 1440, 10080, 43200, 129600, 259200 minutes, with 518400 above the last
                ' band.
                If minutesPerColumn < 16 Then
                    UltraTrackBarZoom.Value = 0
                    ' Counts how many whole units of the chosen step cover the span, rounding up
                    ' so the final partial unit gets a column.
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 15))
                ElseIf minutesPerColumn < 31 Then
                    UltraTrackBarZoom.Value = 1
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 30))
                ElseIf minutesPerColumn < 61 Then
                    UltraTrackBarZoom.Value = 2
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 60))
                ElseIf minutesPerColumn < 241 Then
                    UltraTrackBarZoom.Value = 3
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 240))
                ElseIf minutesPerColumn < 481 Then
                    UltraTrackBarZoom.Value = 4
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 480))
                ElseIf minutesPerColumn < 1441 Then
                    UltraTrackBarZoom.Value = 5
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 1440))
                ElseIf minutesPerColumn < 10081 Then
                    UltraTrackBarZoom.Value = 6
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 10080))
                ElseIf minutesPerColumn < 43201 Then
                    UltraTrackBarZoom.Value = 7
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 43200))
                ElseIf minutesPerColumn < 129601 Then
                    UltraTrackBarZoom.Value = 8
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 129600))
                ElseIf minutesPerColumn < 259201 Then
                    UltraTrackBarZoom.Value = 9
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 259200))
                Else
                    UltraTrackBarZoom.Value = 10
                    columns = CInt(Math.Ceiling(span.TotalMinutes / 518400))
                End If

                utvMain.EnsureDateTimeVisible(firstTask.PlannedStartTime, True)

                Dim width As Integer
                If columns > 0 Then
                    ' One extra column is added as margin. In the example, ceiling(14400 / 10080)
                    ' = 2 becomes 3, so the width is floor(800 / 3) = 266, capped at `ItemIndex`.
                    columns += 1
                    width = CInt(Math.Floor(ItemIndex / columns))
                    If width > maxWidth Then
                        width = maxWidth
                    End If
                Else
                    ' A zero-length span yields no columns, so the 100-pixel minimum is used
                    ' instead.
                    width = minWidth
                End If
                utvMain.ColumnWidth = width
            End If
        End Sub

        ''' <summary>
        ''' Forwards the rows to the player only when the settings ask for selection on click.
        ''' Otherwise the rows are ignored.
        ''' </summary>
        Private Sub ApplySelection(ByVal rows As RowViewCollection)
            If GetMovieSettings().SelectsRowsOnClick() Then
                GetPlayer().SetRowViewSelection(rows)
            End If
        End Sub

        Private Sub OnHighlightColorChanged(sender As Object, e As EventArgs) Handles ucpHighlight.ColorChanged
            If IsUpdating Then
                ' Persists the color only while `IsUpdating` is True, then refreshes the 3D
                ' appearance to match.
                GetMovieSettings().SetHighlightColor(New Color?(ucpHighlight.Color))
                UpdateHighlightAppearance()
            End If
        End Sub

        Private Sub UpdateHighlightAppearance()
            ' The appearance key is built from the color's RGB components, so each distinct color
            ' maps to one entry in the cube's `Appearances3D`.
            Dim key As String = String.Format(Localization.KeyLookup.GetString(2926), ucpHighlight.Color.R, ucpHighlight.Color.G, ucpHighlight.Color.B)

            ' Reuses an existing appearance for this key and adds a new one only when absent, so
            ' the same color does not create duplicate entries.
            If GetPlayer().Cube.Appearances3D.ContainsKey(key) Then
                Appearance = GetPlayer().Cube.Appearances3D(key)
            Else
                Appearance = GetPlayer().Cube.Appearances3D.Add(key, ucpHighlight.Color)
            End If
        End Sub

        Private Sub OnCheckedChanged(sender As Object, e As EventArgs)
            If IsUpdating Then
                ' The checkbox is found through `GetHideObjectsControl(Me)` and cast to
                ' `UltraToggleEditorBase`. If that control is of any other type, the cast throws.
                GetMovieSettings().SetHideOtherObjects(DirectCast(GetHideObjectsControl(Me), UltraToggleEditorBase).Checked)
            End If
        End Sub

        Private Sub OnRenderTimeChanged(sender As Object, e As EventArgs)
            If IsUpdating Then
                ' The numeric editor's value is truncated to an integer through `CInt` before
                ' being stored as the duration.
                GetMovieSettings().SetDuration(New Integer?(CInt(uneRenderTime.Value)))
            End If
        End Sub

        Private Sub OnNumericValueChanged(sender As Object, e As EventArgs) Handles uneFrameRate.ValueChanged
            If IsUpdating Then
                GetMovieSettings().SetFramesPerSecond(New Integer?(CInt(uneFrameRate.Value)))
            End If
        End Sub

        Private Sub UpdateTrackBarRange()
            ' The slider bounds are updated only when settings exist and the timeline slider is
            ' enabled in them.
            If GetMovieSettings() IsNot Nothing AndAlso GetMovieSettings().IsTimelineSliderShown() Then
                Dim range As DateTimeRange = utvMain.VisibleDateTimeRange
                utbTimeline.MinValue = 0
                ' One slider unit equals one whole minute of the visible range. For example, a
                ' visible range of 2.5 hours gives a maximum of 150.
                utbTimeline.MaxValue = CInt(Math.Floor(range.Range.TotalMinutes))
            End If
        End Sub

        ''' <summary>
        ''' Converts the slider's position into a date by sampling the view at the matching
        ''' horizontal point, halfway down its height. For example, slider value 30 of 120 on an
        ''' 800-pixel-wide view gives x = 200. Returns False, leaving `value` unchanged, when the
        ''' view finds no date at that point.
        ''' </summary>
        Private Function TryGetDateAtCursor(ByRef value As DateTime) As Boolean
            Dim viewSize As Size = utvMain.Size
            Dim y As Integer = CInt(viewSize.Height / 2)
            Dim position As Double = utbTimeline.Value / utbTimeline.MaxValue
            viewSize = utvMain.Size
            Dim x As Integer = CInt(position * viewSize.Width)
            Dim result As Object = utvMain.DateTimeFromPoint(New Point(x, y))

            If result IsNot Nothing Then
                value = DirectCast(result, DateTime)
                Return True
            End If

            Return False
        End Function

#End Region

    End Class
End Namespace
