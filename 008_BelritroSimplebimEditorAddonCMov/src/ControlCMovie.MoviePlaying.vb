' Handles drag-and-drop on the task item grid and plays or records a time-lapse movie of the
' scheduled tasks. A drop first reorders grid rows and rebuilds the bound task's items in display
' order, then resolves the dragged actor keys into row views that may be attached to that task.
' Playback sorts the calendar appointments, splits the span from the first start to the latest end
' into frames taken from the movie settings, and builds every snapshot in advance so each can take
' over the primary rows of the one before it. Each snapshot is then applied while the camera
' turns; in play mode the loop is throttled to the frame rate, and in capture mode each frame is
' saved as a PNG. Finally, appearance overrides are cleared from the visible rows.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports Infragistics.Win.UltraWinGrid
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports CalendarSnapshots

Namespace Belritro.Simplebim.Editor.Addon.CMovie

    Partial Class ControlCMovie
        Inherits UserControl

#Region "Variables"

#End Region

#Region "GuiEvents"

#Region "SplitterTaskItemEditor"

#Region "UltraGridTaskItemEditor"

        ''' <summary>
        ''' Runs two stages in turn: reordering, which happens only when the drop lands on a row,
        ''' and relation creation, which runs on every drop that reaches a grid bound to a Task.
        ''' </summary>
        Private Sub UltraGridTaskItemEditor_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
            Dim oRowUI As UltraGridRow
            Dim oRowStart As Integer
            Dim oHighlightedRows As LinkedList(Of Task)
            Dim oExistingTask As Task
            Dim oTask As Task
            Dim oRowViews As RowViewCollection

            ' Converts the screen drop point to grid client coordinates, then walks up from the
            ' element under it to its owning row; Nothing means the drop landed on a header or an
            ' empty area.
            oRowUI = TryCast(Me.UltraGridTaskItemEditor.DisplayLayout.UIElement.ElementFromPoint(Me.UltraGridTaskItemEditor.PointToClient(New Point(e.X, e.Y))).GetContext(GetType(UltraGridRow), True), UltraGridRow)

            'CASE: Adjusting order within Grid 
            If oRowUI IsNot Nothing Then
                oRowStart = oRowUI.Index
                ' The payload is the SelectedRowsCollection that the MouseDown handler passes to
                ' DoDragDrop; every selected row is moved to the index of the row under the drop
                ' point.
                For Each oRowSelect As UltraGridRow In CType(e.Data.GetData(GetType(SelectedRowsCollection)), SelectedRowsCollection)
                    Me.UltraGridTaskItemEditor.Rows.Move(oRowSelect, oRowStart)
                Next

                ' Rebuilds the item list in the grid's new display order, keeping only rows bound
                ' to a Task whose GetRowViews is not Nothing.
                oHighlightedRows = New LinkedList(Of Task)
                For Each oRow As UltraGridRow In Me.UltraGridTaskItemEditor.Rows
                    'get the task via the linked datasource row first
                    If oRow.ListObject IsNot Nothing AndAlso TypeOf oRow.ListObject Is Task Then
                        oExistingTask = CType(oRow.ListObject, Task)
                        If oExistingTask.GetRowViews IsNot Nothing Then

                            'Add highlighted tasks via queue list to preserve order
                            oHighlightedRows.AddLast(oExistingTask)
                        End If
                    End If
                Next

                ' TaskItems is replaced only when at least one task qualified, so an empty result
                ' never overwrites the existing items.
                If oHighlightedRows.Count > 0 AndAlso Me.UltraGridTaskItemEditor.DataSource IsNot Nothing AndAlso TypeOf Me.UltraGridTaskItemEditor.DataSource Is Task Then
                    CType(Me.UltraGridTaskItemEditor.DataSource, Task).TaskItems = oHighlightedRows
                End If
            End If

            If Me.UltraGridTaskItemEditor.DataSource IsNot Nothing AndAlso TypeOf Me.UltraGridTaskItemEditor.DataSource Is Task Then
                oTask = CType(Me.UltraGridTaskItemEditor.DataSource, Task)
                Dim oKeyCollection As Actor3DKeyCollection
                ' GetLocalRowViews notifies the player of the landed content type and returns
                ' Nothing when the wrapper carries no actor keys.
                Dim oDragDropWrapper As DragDropWrapper = ResolveDragDropWrapper(e.Data)
                oKeyCollection = Me.GetLocalRowViews(oDragDropWrapper)
                oRowViews = GetActorMotherRows(GetModelView(), oKeyCollection)

                'Create relations when appropriate
                If oRowViews IsNot Nothing AndAlso oRowViews.Count > 0 AndAlso oRowViews.Count <= 1 Then
                    ' The guard (Count > 0 and Count <= 1) means relations are added only when the
                    ' drop resolves to exactly one mother row.
                    oTask.AddTaskItems(oRowViews, True, True)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Scrolls one line per DragOver event while the pointer is in a 20-pixel band. For
        ''' example, with a grid height of 300, Y = 285 is above 280 and scrolls down. The effect is
        ''' set to Move wherever the pointer is.
        ''' </summary>
        Private Sub UltraGridTaskItemEditor_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
            Dim oPoint As Point
            ' Calculate current mouse position
            oPoint = Me.UltraGridTaskItemEditor.PointToClient(New Point(e.X, e.Y))

            'Scroll the grid when the mouse position comes to within 20 pixels of the top or bottom allowing the user to scroll and drop
            If oPoint.Y < 20 Then

                Me.UltraGridTaskItemEditor.ActiveRowScrollRegion.Scroll(RowScrollAction.LineUp)
            ElseIf oPoint.Y > Me.UltraGridTaskItemEditor.Height - 20 Then

                Me.UltraGridTaskItemEditor.ActiveRowScrollRegion.Scroll(RowScrollAction.LineDown)
            End If

            'The target control is informed that the value will be moved to its location if the drop occurs.
            e.Effect = DragDropEffects.Move

        End Sub


        ''' <summary>
        ''' Starts the drag with the grid's selected rows as data; the DragDrop handler casts them
        ''' back to SelectedRowsCollection.
        ''' </summary>
        Private Sub UltraGridTaskItemEditor_MouseDown(ByVal sender As Object, ByVal e As CancelEventArgs)
            UltraGridTaskItemEditor.DoDragDrop(UltraGridTaskItemEditor.Selected.Rows, DragDropEffects.Move)
        End Sub

        ''' <summary>
        ''' Checks the wrapper kinds in priority order (actor key, key collection, row, then row
        ''' collection or table when it is not a row bucket), so at most one notification is sent.
        ''' The key collection is returned even when no kind matched.
        ''' </summary>
        Private Function GetLocalRowViews(ByVal o As DragDropWrapper) As Actor3DKeyCollection
            If Not o.HasActorKeyCollection Then
                Return Nothing
            End If

            If o.IsActorKey Then
                GetPlayer().NotifyDragDropLanded(New DragDropLandedEventArgs(o.Guid, DragDropContentType.ActorKey, Me.Palette))
            ElseIf o.IsActorKeyCollection Then
                GetPlayer().NotifyDragDropLanded(New DragDropLandedEventArgs(o.Guid, DragDropContentType.ActorKeyCollection, Me.Palette))
            ElseIf IsDragRow(o) Then
                GetPlayer().NotifyDragDropLanded(New DragDropLandedEventArgs(o.Guid, DragDropContentType.Row, Me.Palette))
            ElseIf Not o.IsRowBucket Then
                If IsDragRowCollection(o) Then
                    GetPlayer().NotifyDragDropLanded(New DragDropLandedEventArgs(o.Guid, DragDropContentType.RowCollection, Me.Palette))
                ElseIf o.IsTable Then
                    GetPlayer().NotifyDragDropLanded(New DragDropLandedEventArgs(o.Guid, DragDropContentType.Table, Me.Palette))
                End If
            End If

            Return o.Actor3DKeyCollection
        End Function

#End Region

#End Region

#Region "UcmdPlay"

        Private Sub UcmdPlayCMovie_Click(o As System.Object, e As System.EventArgs) Handles ucmdPlay.Click
            Me.PlayMovie(False)
        End Sub

        Private Sub UcmdViewCMovie_Click(o As System.Object, e As System.EventArgs)
            Me.PlayMovie(True)
        End Sub

        ''' <summary>
        ''' When capture is False, frames are shown in real time; when True, the user picks a folder
        ''' and one image is written per frame. Nothing happens when there are no appointments or
        ''' the computed span is zero.
        ''' </summary>
        Private Sub PlayMovie(capture As Boolean)
            Dim oTaskItemList As List(Of Task)
            Dim eDateStart As Date
            Dim eDateEnd As Date
            Dim strFilename As String

            strFilename = Nothing
            If Me._calendarData.Appointments.Count > 0 Then
                oTaskItemList = New List(Of Task)
                For Each oAppointment As Task In Me._calendarData.Appointments
                    oTaskItemList.Add(oAppointment)
                Next
                ' After sorting, the first task gives the start, but the end needs a full scan
                ' because a task that starts earlier may end before a later one.
                oTaskItemList.Sort(New TaskChronologicalComparer)

                'Start time is based on the first task in chronological order
                eDateStart = oTaskItemList.First.PlannedStartTime

                'End time is based on the latest end time of all tasks
                eDateEnd = oTaskItemList.First.PlannedEndTime
                For Each oItem As Task In oTaskItemList
                    If eDateEnd < oItem.PlannedEndTime Then
                        eDateEnd = oItem.PlannedEndTime
                    End If
                Next

                ' With no time span there is nothing to divide into frames.
                If eDateStart = eDateEnd Then
                    Exit Sub
                End If

                If capture Then
                    Dim oDialog As New FolderBrowserDialog
                    oDialog.Description = CStr(GetLocalizedText(2786))
                    ' Cancelling the folder dialog leaves before any camera key frames or scene
                    ' changes are made.
                    If oDialog.ShowDialog(Me.FindForm) <> DialogResult.OK Then
                        Exit Sub
                    End If
                    strFilename = oDialog.SelectedPath
                End If

                Dim duration As TimeSpan = eDateEnd - eDateStart

                ' Example: 25 fps for 10 s gives 250 frames. A span of 5 days (7200 minutes) gives
                ' 28.8 minutes per frame, and the frame interval is 10 * 1000 / 250 = 40 ms.
                Dim iFrameCount As Integer = GetMovieSettings().FramesPerSecond.Value * GetMovieSettings().Duration.Value
                Dim dMinutesPerFrame As Double = duration.TotalMinutes / iFrameCount
                Dim iFrameInterval As Integer = CInt(GetMovieSettings().Duration.Value * 1000 / iFrameCount)

                ' The schedule start is keyed to 0 and its end to 360; RotateViewToTime later
                ' positions the camera from each snapshot's capture time.
                Me.ViewCamera.AddKeyFrame(eDateStart, 0)
                Me.ViewCamera.AddKeyFrame(eDateEnd, 360)

                If Me.uceHideObjects.Checked Then
                    Me.Scene3D.HideAllObjects(True)
                End If

                Me.ViewCamera.Configure(iFrameCount)

                Dim iCounter As Integer = 1
                Dim strTemplate As String = String.Empty
                ' Padding the empty string yields one zero per digit of the frame count, so 250
                ' frames gives "000" and frame 7 is written as "007". With 9 or fewer frames the
                ' names are not padded.
                If iFrameCount > 9 Then
                    strTemplate = strTemplate.PadLeft(iFrameCount.ToString.Length, "0"c)
                End If

                Dim oSnapshots As New List(Of RowViewSnapshot)
                Dim eDate As Date = eDateStart
                ' Snapshot times run from the start in steps of dMinutesPerFrame while they are
                ' strictly before the end. The count is therefore about iFrameCount, and
                ' AddMinutes rounding can shift it by one.
                While eDate < eDateEnd
                    Me.AddSnapshot(eDate, oTaskItemList, oSnapshots)
                    eDate = eDate.AddMinutes(dMinutesPerFrame)
                End While

                ' In play mode the loop sleeps only for what is left of the interval. For example,
                ' 15 ms of work against a 40 ms interval sleeps 25 ms, while frames slower than
                ' the interval are not delayed.
                For Each oSnapshot As RowViewSnapshot In oSnapshots
                    Dim eFrameStart As Date = Date.Now
                    Me.ViewCamera.RotateViewToTime(Me.Scene3D, oSnapshot.GetCapturedAt())
                    Me.ApplySnapshot(oSnapshot)
                    If capture Then
                        Me.WriteImage(strFilename, strTemplate, iCounter)
                    Else
                        Dim oElapsed As TimeSpan = Date.Now - eFrameStart
                        If oElapsed.TotalMilliseconds < iFrameInterval Then
                            Threading.Thread.Sleep(iFrameInterval - CInt(oElapsed.TotalMilliseconds))
                        End If
                    End If
                Next

                ' Clears overrides from rows currently visible in the scene. The 3D check comes
                ' first, so a row with both override kinds has only its 3D override removed.
                GetModelView().SuspendEvents(True)
                For Each oRow As RowView In Me.GetVisibleRows()
                    If oRow.HasAppearance3DOverride Then
                        oRow.RemoveAppearance3DOverride()
                    ElseIf oRow.HasAppearance2DOverride Then
                        oRow.RemoveAppearance2DOverride()
                    End If
                Next
                GetModelView().ResumeEvents(False)
            End If
        End Sub

        ''' <summary>
        ''' A task counts as active when its planned interval contains the time at both ends. For
        ''' example, a task from 08:00 to 12:00 is included at exactly 12:00. The first snapshot
        ''' starts from an empty previous set.
        ''' </summary>
        Private Sub AddSnapshot(ByVal time As Date, ByVal tasks As List(Of Task), ByVal snapshots As List(Of RowViewSnapshot))
            Dim oSnapshot As RowViewSnapshot
            Dim oRowViews As New RowViewCollection

            For Each oTask As Task In tasks
                If oTask.PlannedStartTime <= time AndAlso oTask.PlannedEndTime >= time Then
                    oRowViews.Add(oTask.GetRowViews())
                End If
            Next

            If snapshots.Count > 0 Then
                oSnapshot = New RowViewSnapshot(time, oRowViews, snapshots.Last().GetPrimaryRows())
            Else
                oSnapshot = New RowViewSnapshot(time, oRowViews, New RowViewCollection)
            End If
            snapshots.Add(oSnapshot)
        End Sub

        ''' <summary>
        ''' Secondary rows get this control's appearance: a 3D override if they have 3D reference
        ''' geometry, otherwise a 2D override. Tertiary rows lose their overrides. Model view events
        ''' stay suspended until all changes are made.
        ''' </summary>
        Private Sub ApplySnapshot(ByVal snapshot As RowViewSnapshot)
            GetModelView().SuspendEvents(True)

            For Each oRow As RowView In snapshot.GetSecondaryRows()
                If oRow.HasReferenceGeometry3D Then
                    oRow.SetAppearance3DOverride(Me.Appearance.Key)
                ElseIf oRow.HasReferenceGeometry2D Then
                    oRow.SetAppearance2DOverride(Me.Appearance.Key)
                End If
            Next
            ShowRowObjects(Me.Scene3D, snapshot.GetSecondaryRows(), False)

            For Each oRow As RowView In snapshot.GetTertiaryRows()
                If oRow.HasAppearance3DOverride Then
                    oRow.RemoveAppearance3DOverride()
                ElseIf oRow.HasAppearance2DOverride Then
                    oRow.RemoveAppearance2DOverride()
                End If
            Next

            GetModelView().ResumeEvents(False)
        End Sub

        ''' <summary>
        ''' Always returns a collection, empty when the scene reports nothing, so callers can
        ''' iterate it without a null check.
        ''' </summary>
        Private Function GetVisibleRows() As RowViewCollection
            Dim oRows As RowViewCollection = Nothing
            Me.Scene3D.TryGetVisibleObjects(0, oRows)
            If oRows Is Nothing Then
                oRows = New RowViewCollection
            End If
            Return oRows
        End Function

        ''' <summary>
        ''' Sends a metadata message to the player, then reads the frame bitmap from the clipboard.
        ''' If no bitmap is present, no file is written and COUNT is not incremented, so file
        ''' numbering stays contiguous.
        ''' </summary>
        Private Sub WriteImage(ByVal filename As String, ByVal template As String, ByRef COUNT As Integer)

            Dim oMetadata As MetadataCollection

            oMetadata = New MetadataCollection
            oMetadata.SetItem(CStr(GetLocalizedText(2856)), String.Empty)

            GetPlayer().SendMessage(oMetadata)
            'Get bitmap from clipboard
            Dim oClipboard As IDataObject = Clipboard.GetDataObject
            If oClipboard.GetDataPresent(GetType(Bitmap)) Then
                Dim oBitmap = CType(oClipboard.GetData(GetType(Bitmap)), Bitmap)
                ' White pixels become transparent, and the transparency is kept because the file
                ' is saved as PNG.
                oBitmap.MakeTransparent(Color.White)

                'Save bitmap as unique filename
                Dim oGraphics As Graphics = Graphics.FromImage(oBitmap)
                oGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                oGraphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                oGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                'template
                Dim strCounter As String
                If String.IsNullOrEmpty(template) Then
                    strCounter = COUNT.ToString()
                Else
                    strCounter = COUNT.ToString(template)
                End If

                ' The localized format string receives the folder as {0} and the padded counter as
                ' {1}. COUNT is ByRef, so the caller's counter advances with each saved file.
                oBitmap.Save(String.Format(CStr(GetLocalizedText(2882)), filename, strCounter), ImageFormat.Png)
                COUNT += 1
                oGraphics.Dispose()
                oBitmap.Dispose()
            End If
        End Sub


#End Region

#End Region

    End Class

End Namespace
