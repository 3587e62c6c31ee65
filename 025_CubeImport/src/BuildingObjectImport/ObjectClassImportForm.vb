' Moves items between paired "out" and "in" list views, one pair for object classes and one for
' building storeys, by drag and drop, and switches each group's controls on or off. A mouse-move
' handler on a source list starts a Move drag of its selected items once the pointer leaves a
' small box around _dragStartPoint, and records the source list in _dragSource. DragEnter handlers
' on the opposite side allow Move only when _dragSource names the matching source, so drops onto
' the same list or into the other group are refused. DragDrop handlers detach each dragged item
' from the list that holds it, add it to the target, and adjust the tab shown on the "in" side. No
' drag starts while _dragStartPoint is (-1, -1).
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinListView

Namespace BuildingObjectImport
Partial Class ObjectClassImportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When False, SetObjectClassControlsEnabled leaves utcObjectClassesIn's enabled state as it is
    ''' instead of following the other object class controls.
    ''' </summary>
    Private _enableObjectClassTabs As Boolean

    Friend WithEvents uosFull As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents tlpObjectClasses As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ulvObjectClassesIn As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents ulvBuildingStoreysIn As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents ulvBuildingStoreysOut As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents ulblObjectClassesDo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblBuildingStoreysDont As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblBuildingStoreysDo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblObjectClassDropInfo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblBuildingStoreyDropInfo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents utcObjectClassesIn As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents utcBuildingStoreysIn As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents uceSpaceBoundaries As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ulvObjectClassesOut As Infragistics.Win.UltraWinListView.UltraListView


    Private Sub OnScopeValueChanged(sender As Object, e As EventArgs) Handles uosFull.ValueChanged
        ' The storey controls are enabled only when the second option (index 1) is checked; index
        ' 0, or -1 with nothing checked, disables them.
        SetBuildingStoreyControlsEnabled(uosFull.CheckedIndex = 1)
    End Sub

    ''' <summary>
    ''' Turns the object class lists, labels and drop hint on or off together, and swaps the drop
    ''' hint's style set so it looks active or inactive.
    ''' </summary>
    Private Sub SetObjectClassControlsEnabled(state As Boolean)

        ulvObjectClassesOut.Enabled = state
        ulvObjectClassesIn.Enabled = state
        ulblObjectClassDropInfo.Enabled = state
        ulblObjectClassesDont.Enabled = state
        ulblObjectClassesDo.Enabled = state

        If state Then
            ulblObjectClassDropInfo.StyleSetName = "ContextualGroupBackgroundComplementary"
        Else
            ulblObjectClassDropInfo.StyleSetName = "listSchemeExchangeStreamsDress"
        End If

        ' The tab control and the space boundaries check box follow the state only when their
        ' flags are set; otherwise this call does not change them.
        If _enableObjectClassTabs Then
            utcObjectClassesIn.Enabled = state
        End If

        If _enableSpaceBoundaries Then
            uceSpaceBoundaries.Enabled = state
        End If

    End Sub

    ''' <summary>
    ''' Storey counterpart of SetObjectClassControlsEnabled, with no optional controls, so all five
    ''' controls always follow the state.
    ''' </summary>
    Private Sub SetBuildingStoreyControlsEnabled(state As Boolean)

        ulvBuildingStoreysOut.Enabled = state
        ulvBuildingStoreysIn.Enabled = state
        ulblBuildingStoreyDropInfo.Enabled = state
        ulblBuildingStoreysDont.Enabled = state
        ulblBuildingStoreysDo.Enabled = state

        If state Then
            ulblBuildingStoreyDropInfo.StyleSetName = "ContextualGroupBackgroundComplementary"
        Else
            ulblBuildingStoreyDropInfo.StyleSetName = "listSchemeScribbeShaded"
        End If

    End Sub

    ''' <summary>
    ''' Runs on every mouse move, so a drag starts only while the left button is held, a start point
    ''' is recorded and at least one item is selected.
    ''' </summary>
    Private Sub OnObjectClassesOutMouseDown(sender As Object, e As MouseEventArgs) Handles ulvObjectClassesOut.MouseMove
        If e.Button <> MouseButtons.Left Then Exit Sub

        If Not HasDragStartPoint() Then Exit Sub

        If ulvObjectClassesOut.SelectedItems.Count <= 0 Then Exit Sub

        Dim dragPoint As New Point(e.X, e.Y)
        ' The box has the system drag size and is centred on the start point: with a 4 by 4 size
        ' and a start at (100, 50), X and Y shift by 2 to (98, 48), and moves up to (101, 51) do
        ' not start a drag. CInt rounds halves to even, so an odd width of 5 shifts by 2.
        Dim dragRect As New Rectangle(_dragStartPoint, SystemInformation.DragSize)
        dragRect.X -= CInt(SystemInformation.DragSize.Width / 2)
        dragRect.Y -= CInt(SystemInformation.DragSize.Height / 2)

        If Not dragRect.Contains(dragPoint) Then
            ' _dragSource is set before DoDragDrop because DoDragDrop does not return until the
            ' drop ends, and the DragEnter handlers read it while the drag is in progress.
            _dragSource = DragSource.ObjectClassesOut
            ulvObjectClassesOut.DoDragDrop(ulvObjectClassesOut.SelectedItems, DragDropEffects.Move)
        End If
    End Sub

    ''' <summary>
    ''' The "out" list accepts only items dragged from the "in" list; any other source gets None, so
    ''' WinForms does not raise DragDrop for it.
    ''' </summary>
    Private Sub OnObjectClassesInDragEnter(sender As Object, e As DragEventArgs) Handles ulvObjectClassesOut.DragEnter
        If _dragSource = DragSource.ObjectClassesIn Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' No check of _dragSource is needed here, because DragEnter already refused any other source.
    ''' </summary>
    Private Sub OnObjectClassesOutDragDrop(sender As Object, e As DragEventArgs) Handles ulvObjectClassesOut.DragDrop
        If Not e.Data Is Nothing Then
            Dim selItems As Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection = TryCast(e.Data.GetData(GetType(Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)), Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)
            If Not selItems Is Nothing Then
                ' Walking from the last index down means that, if removing an item from
                ' SelectedItems also shrinks this collection, the indices still to visit stay
                ' valid.
                For i As Integer = selItems.Count - 1 To 0 Step -1
                    Dim oneItem As Infragistics.Win.UltraWinListView.UltraListViewItem = selItems.Item(i)
                    ' oneItem.Control is the list that currently holds the item; the item is taken
                    ' out of both its selection and its items before it is added to the target
                    ' list.
                    With oneItem.Control
                        .SelectedItems.Remove(oneItem)
                        .Items.Remove(oneItem)
                    End With
                    ulvObjectClassesOut.Items.Add(oneItem)
                Next
                ' Once the "in" list is empty, the tab control goes back to its "physical" tab.
                If ulvObjectClassesIn.Items.Count = 0 Then utcObjectClassesIn.SelectedTab = utcObjectClassesIn.Tabs.Item("physical")
            End If
        End If
    End Sub

    Private Sub OnObjectClassesInMouseDown(sender As Object, e As MouseEventArgs) Handles ulvObjectClassesIn.MouseMove
        ' Same start rule and centred box as the "out" list, written as one combined condition.
        If e.Button = MouseButtons.Left AndAlso HasDragStartPoint() AndAlso ulvObjectClassesIn.SelectedItems.Count > 0 Then
            Dim dragPoint As New Point(e.X, e.Y)
            Dim dragRect As New Rectangle(_dragStartPoint, SystemInformation.DragSize)
            dragRect.X -= CInt(SystemInformation.DragSize.Width / 2)
            dragRect.Y -= CInt(SystemInformation.DragSize.Height / 2)

            If Not dragRect.Contains(dragPoint) Then
                _dragSource = DragSource.ObjectClassesIn
                ulvObjectClassesIn.DoDragDrop(ulvObjectClassesIn.SelectedItems, DragDropEffects.Move)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached to the "in" list, its layout panel and the drop hint label, so the whole "in" area
    ''' accepts a drag from the "out" list.
    ''' </summary>
    Private Sub OnObjectClassesOutDragEnter(sender As Object, e As DragEventArgs) Handles ulvObjectClassesIn.DragEnter, tlpObjectClassesIn.DragEnter, ulblObjectClassDropInfo.DragEnter
        If _dragSource = DragSource.ObjectClassesOut Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Handles drops onto any of those three areas and always adds the items to ulvObjectClassesIn,
    ''' whichever control received the drop.
    ''' </summary>
    Private Sub OnObjectClassesInDragDrop(sender As Object, e As DragEventArgs) Handles ulvObjectClassesIn.DragDrop, tlpObjectClassesIn.DragDrop, ulblObjectClassDropInfo.DragDrop
        Dim idx As Integer
        Dim selItems As Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection

        If e.Data Is Nothing Then Exit Sub
        selItems = TryCast(e.Data.GetData(GetType(Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)), Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)
        If selItems Is Nothing Then Exit Sub
        ' Any successful drop into the "in" side switches to the "functional" tab before the items
        ' are moved.
        utcObjectClassesIn.SelectedTab = utcObjectClassesIn.Tabs.Item("functional")
        For idx = selItems.Count - 1 To 0 Step -1
            Dim oneItem As Infragistics.Win.UltraWinListView.UltraListViewItem = selItems.Item(idx)
            With oneItem.Control
                .SelectedItems.Remove(oneItem)
                .Items.Remove(oneItem)
            End With
            ulvObjectClassesIn.Items.Add(oneItem)
        Next
    End Sub

    Private Sub OnBuildingStoreysOutMouseDown(sender As Object, e As MouseEventArgs) Handles ulvBuildingStoreysOut.MouseMove
        ' Same left-button, start point and selection checks as the object class lists, applied to
        ' the storey "out" list.
        If e.Button = MouseButtons.Left AndAlso HasDragStartPoint() AndAlso Me.ulvBuildingStoreysOut.SelectedItems.Count > 0 Then
            Dim dragPoint As New Point(e.X, e.Y)
            Dim dragRect As New Rectangle(_dragStartPoint, SystemInformation.DragSize)
            dragRect.X -= CInt(SystemInformation.DragSize.Width / 2)
            dragRect.Y -= CInt(SystemInformation.DragSize.Height / 2)

            If Not dragRect.Contains(dragPoint) Then
                _dragSource = DragSource.BuildingStoreysOut
                Me.ulvBuildingStoreysOut.DoDragDrop(Me.ulvBuildingStoreysOut.SelectedItems, DragDropEffects.Move)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The storey "out" list accepts only drags that started in the storey "in" list.
    ''' </summary>
    Private Sub OnBuildingStoreysInDragEnter(sender As Object, e As DragEventArgs) Handles ulvBuildingStoreysOut.DragEnter

        If _dragSource = DragSource.BuildingStoreysIn Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub OnBuildingStoreysOutDragDrop(sender As Object, e As DragEventArgs) Handles ulvBuildingStoreysOut.DragDrop

        If Not (e.Data Is Nothing) Then
            Dim selItems = TryCast(e.Data.GetData(GetType(Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)), Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)
            If Not (selItems Is Nothing) Then
                ' Walks backward with a While loop, for the same reason as the For loops in the
                ' other drop handlers.
                Dim idx As Integer = selItems.Count - 1
                While idx >= 0
                    Dim oneItem As Infragistics.Win.UltraWinListView.UltraListViewItem = selItems.Item(idx)
                    With oneItem.Control
                        .SelectedItems.Remove(oneItem)
                        .Items.Remove(oneItem)
                    End With
                    ulvBuildingStoreysOut.Items.Add(oneItem)
                    idx -= 1
                End While
                ' When the storey "in" list is empty, its tab control returns to the "building"
                ' tab.
                If ulvBuildingStoreysIn.Items.Count = 0 Then utcBuildingStoreysIn.SelectedTab = utcBuildingStoreysIn.Tabs.Item("building")
            End If
        End If

    End Sub

    Private Sub OnBuildingStoreysInMouseDown(sender As Object, e As MouseEventArgs) Handles ulvBuildingStoreysIn.MouseMove
        ' The negated OrElse chain is true only with the left button held, a start point recorded
        ' and at least one item selected, the same as the other start handlers.
        If Not (e.Button <> MouseButtons.Left OrElse Not HasDragStartPoint() OrElse ulvBuildingStoreysIn.SelectedItems.Count <= 0) Then
            Dim dragPoint As New Point(e.X, e.Y)
            Dim dragRect As New Rectangle(_dragStartPoint, SystemInformation.DragSize)
            dragRect.X -= CInt(SystemInformation.DragSize.Width / 2)
            dragRect.Y -= CInt(SystemInformation.DragSize.Height / 2)

            If Not dragRect.Contains(dragPoint) Then
                _dragSource = DragSource.BuildingStoreysIn
                Me.ulvBuildingStoreysIn.DoDragDrop(ulvBuildingStoreysIn.SelectedItems, DragDropEffects.Move)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The storey "in" list, its panel and its drop hint accept only drags from the storey "out"
    ''' list; any other value of _dragSource gives None.
    ''' </summary>
    Private Sub OnBuildingStoreysOutDragEnter(sender As Object, e As DragEventArgs) Handles ulvBuildingStoreysIn.DragEnter, tlpBuildingStoreysIn.DragEnter, ulblBuildingStoreyDropInfo.DragEnter

        Select Case _dragSource
            Case DragSource.BuildingStoreysOut
                e.Effect = DragDropEffects.Move
            Case Else
                e.Effect = DragDropEffects.None
        End Select

    End Sub

    Private Sub OnBuildingStoreysInDragDrop(sender As Object, e As DragEventArgs) Handles ulvBuildingStoreysIn.DragDrop, tlpBuildingStoreysIn.DragDrop, ulblBuildingStoreyDropInfo.DragDrop

        If Not (e.Data Is Nothing) Then
            Dim selItems As Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection = TryCast(e.Data.GetData(GetType(Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)), Infragistics.Win.UltraWinListView.UltraListViewSelectedItemsCollection)
            If Not selItems Is Nothing Then
                ' Dropping storeys into the "in" side selects the "physical" tab of the storey tab
                ' control.
                utcBuildingStoreysIn.SelectedTab = utcBuildingStoreysIn.Tabs.Item("physical")
                For i As Integer = selItems.Count - 1 To 0 Step -1
                    Dim oneItem As Infragistics.Win.UltraWinListView.UltraListViewItem = selItems.Item(i)
                    With oneItem.Control
                        .SelectedItems.Remove(oneItem)
                        .Items.Remove(oneItem)
                    End With
                    ulvBuildingStoreysIn.Items.Add(oneItem)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' (-1, -1) marks that no start point is recorded; any other point, including (0, 0), counts as
    ''' a valid start.
    ''' </summary>
    Private Function HasDragStartPoint() As Boolean
        Return _dragStartPoint <> New Point(-1, -1)
    End Function

End Class
End Namespace
