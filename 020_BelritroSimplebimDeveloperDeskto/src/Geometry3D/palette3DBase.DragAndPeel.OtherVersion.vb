' Passes the 3D view's selection to the model player, starts drags out of the 3D view, and peels
' dragged objects once a drop lands. updatePlayerSelection sends the selected objects of the
' bucket under the pointer to the player as rows. startDragFrom3D builds the drag payload
' according to DragAndDropMode. In Objects mode it also stores the drag's Guid, its source
' viewport and the keys to peel in fields. handlePeeling and handlePeelingToExternalApps read
' those fields after a drop and peel those keys in the source bucket, so a drag from
' startDragFrom3D must come before either of them.
Imports System.Linq.Expressions
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.BaseTypes
Imports Belritro.Simplebim.Developer.Core.DataCube.Classes
Imports Belritro.Simplebim.Developer.Desktop.MVVMObjects
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.FormattedLinkLabel

' Members of palette3DBase.DragAndPeel from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' passes the selection of the 3D caches on to the player. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updatePlayerSelection()

        ' current selection .... 
        Dim bucket As Bucket3D = Nothing

        ' Nothing is passed on while Speak is False.
        If Not Speak Then Return

        ' check. 
        If Engine3D Is Nothing Then Return

        Dim pointedSourceID As Integer = Engine3D.PointedSourceID

        ' The bucket is found by the viewport ID under the pointer; if there is no bucket for that
        ' ID, the player is left as it is.
        If Not _viewportBucketManager.TryGetBucket(pointedSourceID, bucket) Then Return

        ' An empty 3D selection clears the player's selection instead of leaving old rows
        ' selected.
        If Not bucket.HasSelectedObjects() Then
            GetModelPlayer().ClearSelection()
            Return
        End If

        Dim pickedSelection As IPickSolver = getPickSolver()

        Dim RowViewList As New RowViewCollection()

        ' If the mother rows cannot be resolved, the player keeps its old selection and _selectionSetFrom3D
        ' stays unchanged.
        If Not bucket.TryGetMotherRowsForSelected(RowViewList, pickedSelection) Then Return

        ' The flag is set to True before SetRowViewSelection runs and is not reset in this method.
        _selectionSetFrom3D = True

        ' The cast needs GetModelPlayer to return a SingleModelPlayer; any other player type
        ' raises InvalidCastException.
        DirectCast(GetModelPlayer(), SingleModelPlayer).SetRowViewSelection(GetPaletteType(), RowViewList)

    End Sub

    ''' <summary>
    ''' starts dragging the pointed objects out of the 3D view, 
    ''' depending on the drag and drop mode and the modifier keys. 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub startDragFrom3D()

        Dim dragWrapper As DragDropWrapper
        Dim rowList As New RowViewCollection()
        Dim bucket As Bucket3D = Nothing
        ' One builder serves two modes: Objects mode uses it for the tooltip description and Data
        ' mode uses it for the payload.
        Dim builder As New DragDataBuilder(DirectCast(GetBoundModelView(), ModelView))
        Dim label As UltraFormattedLinkLabel = Nothing

        If Not ConfigurationObject.DragEnabled Then Return

        Dim pointedSourceID As Integer = Engine3D.PointedSourceID

        If Not _viewportBucketManager.TryGetBucket(pointedSourceID, bucket) Then Return

        Select Case Me.DragAndDropMode

            Case DragAndDropMode.Objects

                Dim toolTipText As String = String.Empty
                toolTipText = DirectCast(builder.GetDescription(getPickSolver(), asCLF8dnPA), String)

                Dim pickedSelection As IPickSolver = getPickSolver()

                ' The rows cover both selected and highlighted objects; if they cannot be
                ' resolved, no drag starts and _keysToPeel keeps its previous contents.
                If Not bucket.TryGetMotherRowsForSelectedAndHighlighted(rowList, pickedSelection) Then Return

                ' _keysToPeel is rebuilt for each Objects drag: selected keys first, then
                ' highlighted keys not already in the list, so each key appears once. For example,
                ' selected {3,5} and highlighted {5,7} give [3,5,7]. With peeling disabled the
                ' list stays empty.
                _keysToPeel.Clear()

                If ConfigurationObject.PeelingEnabled Then
                    For Each key As Integer In DirectCast(bucket.SelectedKeys, ActorKeyValueCollection)
                        _keysToPeel.Add(key)
                    Next
                    For Each key As Integer In DirectCast(bucket.HighlightedKeys, ActorKeyValueCollection)
                        If Not _keysToPeel.Contains(key) Then _keysToPeel.Add(key)
                    Next
                End If

                dragWrapper = New DragDropWrapper(rowList, DirectCast(GetBoundModelView(), ModelView))
                dragWrapper.ToolTipText = toolTipText

                ' The Peel flag depends on the solver type: a PickSolver needs IsEmpty to be
                ' False, and any other solver needs HasPicks. _isPeelDrag stays True until the
                ' drag ends.
                If TypeOf pickedSelection Is PickSolver Then
                    If Not DirectCast(pickedSelection, PickSolver).IsEmpty Then
                        dragWrapper.Flags.Add("Peel")
                        _isPeelDrag = True
                    End If
                ElseIf pickedSelection.HasPicks Then
                    dragWrapper.Flags.Add("Peel")
                    _isPeelDrag = True
                End If

                ' handlePeeling matches the landing event against this Guid and peels in the
                ' viewport stored here.
                _dragWrapperGuid = dragWrapper.Guid
                _dragSourceID = pointedSourceID

                ' In Viewer mouse mode the engine is put into its dragging state and the tooltip
                ' label shows "Dragging..." for as long as DoDragDrop blocks.
                If ConfigurationObject.MouseModeValueGlobal = MouseModeType.Viewer Then
                    Engine3D.SetDragging(True)
                    If TryGetTooltipLabel(pointedSourceID, label) Then
                        label.Text = "Dragging..."
                        label.Refresh()
                    End If
                End If

                ' DoDragDrop blocks until the drop or the cancel, so the lines after it run once
                ' the drag has ended.
                Me.DoDragDrop(dragWrapper, DragDropEffects.Link)

                If ConfigurationObject.MouseModeValueGlobal = MouseModeType.Viewer Then
                    If TryGetTooltipLabel(pointedSourceID, label) Then
                        label.Text = String.Empty
                        label.Refresh()
                    End If
                End If

                ' Whatever the drop result was, the peel flag is reset, the selection is set again
                ' on the source viewport, the highlight is cleared and the view is redrawn.
                _isPeelDrag = False

                Engine3D.SetObjectSelection(pointedSourceID)
                bucket.ClearHighlight()
                Engine3D.RefreshView(pointedSourceID)

            ' In each branch the tooltip text is dragged as a copy, and only when the bucket has
            ' highlighted objects.
            Case DragAndDropMode.Tooltip

                If ModifierKeys = Keys.Control OrElse ModifierKeys = Keys.ControlKey Then
                    If Not bucket.HasHighlightedObjects() Then Return
                    Me.DoDragDrop(_tooltipDragText, DragDropEffects.Copy)
                    Return
                ElseIf ModifierKeys = (Keys.Shift Or Keys.Control) OrElse
                       ModifierKeys = (Keys.Shift Or Keys.ControlKey) OrElse
                       ModifierKeys = (Keys.ShiftKey Or Keys.Control) OrElse
                       ModifierKeys = Keys.ControlKey Then
                    If Not bucket.HasHighlightedObjects() Then Return
                    Me.DoDragDrop(_tooltipDragText, DragDropEffects.Copy)
                    Return
                Else
                    If Not bucket.HasHighlightedObjects() Then Return
                    Me.DoDragDrop(_tooltipDragText, DragDropEffects.Copy)
                End If

            ' The two Boolean arguments of BuildDragData depend on the modifier keys: Control
            ' gives (True, True), Shift with Control gives (True, False), and anything else gives
            ' (False, True). handlePeelingToExternalApps then works on the _keysToPeel and
            ' _dragSourceID last set by an Objects drag, because this mode sets neither.
            Case DragAndDropMode.Data

                If ModifierKeys = Keys.Control OrElse ModifierKeys = Keys.ControlKey Then
                    If Not bucket.HasSelectedObjects() Then Return
                    ' Peeling runs only when the drop reports Copy; a cancelled drop returns None
                    ' and skips it.
                    If Me.DoDragDrop(builder.BuildDragData(True, True, Engine3D, _viewportBucketManager), DragDropEffects.Copy) <> DragDropEffects.Copy Then Return
                    If ConfigurationObject.PeelingEnabled Then handlePeelingToExternalApps()
                    Return
                ElseIf ModifierKeys = (Keys.Shift Or Keys.Control) OrElse
                       ModifierKeys = (Keys.Shift Or Keys.ControlKey) OrElse
                       ModifierKeys = (Keys.ShiftKey Or Keys.Control) OrElse
                       ModifierKeys = Keys.ControlKey Then
                    If Not bucket.HasSelectedObjects() Then Return
                    If Me.DoDragDrop(builder.BuildDragData(True, False, Engine3D, _viewportBucketManager), DragDropEffects.Copy) <> DragDropEffects.Copy Then Return
                    If ConfigurationObject.PeelingEnabled Then handlePeelingToExternalApps()
                    Return
                Else
                    If Not bucket.HasSelectedObjects() Then Return
                    If Me.DoDragDrop(builder.BuildDragData(False, True, Engine3D, _viewportBucketManager), DragDropEffects.Copy) <> DragDropEffects.Copy Then Return
                    If ConfigurationObject.PeelingEnabled Then handlePeelingToExternalApps()
                    Return
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Runs when a drop lands in the player, and peels only for a drop that came from this
    ''' palette's last Objects drag.
    ''' </summary>
    Protected Sub handlePeeling(ByVal sender As SingleModelPlayer, ByVal e As DragDropLandedEventArgs)

        Dim bucket As Bucket3D = Nothing

        If Not ConfigurationObject.PeelingEnabled Then Return

        Dim sourceGuid As Guid = e.SourceGuid

        ' Only drags started by startDragFrom3D in this palette peel; _dragWrapperGuid holds that drag's
        ' Guid, so landing events from other drags are ignored.
        If Not sourceGuid.Equals(_dragWrapperGuid) Then Return

        ' A drop that lands back on this palette does not peel.
        If e.IsTarget(DirectCast(Me, IPaletteModule)) Then Return

        ' Only row lists and source-ID lists peel; Or evaluates both comparisons, which does no
        ' harm here.
        If Not (e.ContentType = DragDropContentType.RowList Or e.ContentType = DragDropContentType.SourceIDList) Then Return

        '--------------------------'
        '  set selection on view.  '
        '--------------------------'

        Engine3D.SetObjectSelection(_dragSourceID)

        If Not _viewportBucketManager.TryGetBucket(_dragSourceID, bucket) Then Return

        '--------------------------'
        '  peel selected objects   '
        '--------------------------'

        bucket.ClearHighlight()
        ' Peel mode is switched on before the keys gathered in startDragFrom3D are handed over,
        ' and the view is redrawn afterwards.
        bucket.SetPeelMode(True, True)
        bucket.SetPeeledRows(_keysToPeel, True)

        Engine3D.RefreshView(_dragSourceID)

    End Sub

    ''' <summary>
    ''' Does the same peeling as handlePeeling but without the Guid, target or content-type checks;
    ''' Data-mode drags call it after a Copy drop.
    ''' </summary>
    Protected Sub handlePeelingToExternalApps()

        Dim bucket As Bucket3D = Nothing

        If Not ConfigurationObject.PeelingEnabled Then Return

        Engine3D.SetObjectSelection(_dragSourceID)

        ' The selection is set even when no bucket is found for _dragSourceID; then nothing is peeled
        ' or redrawn.
        If _viewportBucketManager.TryGetBucket(_dragSourceID, bucket) Then

            '--------------------------'
            '  peel selected objects   '
            '--------------------------'

            bucket.ClearHighlight()
            bucket.SetPeelMode(True, True)
            bucket.SetPeeledRows(_keysToPeel, True)

            Engine3D.RefreshView(_dragSourceID)

        End If

    End Sub

End Class
End Namespace
