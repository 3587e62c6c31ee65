' Tracks changes to a row group's rows by taking a snapshot and comparing against it.
' StoreRowsSnapshot records the current rows on this group and every ancestor before a change.
' Afterwards, OnRowsUpdated or RemoveDeletedRows compares against that snapshot, reports only the
' difference to the model, the parent group and subscribers, and then clears the snapshot.
' IsRowAllowed and the CanContainObject overloads walk up the classification's parent chain to
' consult the model's group categories. The RemoveRowsFromChildren overloads walk classifications
' and child groups to strip rows from manual groups other than a source group, recording each
' removal in a tracker.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Partial Public MustInherit Class RowGroupBase
    Implements IDisposable

#Region " EVENTS "

    Public Event RowGroupNameChanged As RowGroupNameChangedEventHandler
    Public Event RowGroupClassificationChanged As RowGroupClassificationChangedEventHandler

#End Region

#Region "PRIVATE OBJECTS"
    ''' <summary>
    ''' Ungrouped counterpart that is told to refresh its rows at the end of each add or remove pass
    ''' on this group.
    ''' </summary>
    Private _reference As UngroupedRowGroup
    ''' <summary>
    ''' Snapshot of Rows taken by StoreRowsSnapshot; both comparison methods reset it to Nothing
    ''' after use, so it serves one change only.
    ''' </summary>
    Private _allowedRows As RowReadOnlyCollection
    ''' <summary>
    ''' When False, no snapshot is taken and no add or remove notifications are produced.
    ''' </summary>
    Private _allowsRows As Boolean
    ''' <summary>
    ''' Owning collection, whose Model receives notifications and supplies categories and groups;
    ''' when it is Nothing, snapshotting and comparing are skipped.
    ''' </summary>
    Private _collection As ModelRowGroupCollection
#End Region

#Region " OPERATIONS "

    ''' <summary>
    ''' Must run before the rows change so that OnRowsUpdated or RemoveDeletedRows has a baseline;
    ''' the upward recursion gives each ancestor its own baseline, which those methods consume as
    ''' they propagate upward.
    ''' </summary>
    Private Sub StoreRowsSnapshot()
        If Me._allowsRows = False Then Return
        If Me._collection Is Nothing Then Return

        Me._allowedRows = Me.Rows

        If Me.HasParentGroup Then
            Call Me.ParentGroup.StoreRowsSnapshot()
        End If

    End Sub

    ''' <summary>
    ''' Only rows in ObjectRows that are missing from the snapshot count as added: a snapshot of
    ''' {A,B} and ObjectRows of {B,C} yields {C}. The parent receives just those new rows and
    ''' compares them against its own snapshot.
    ''' </summary>
    Private Sub OnRowsUpdated(ByVal ObjectRows As RowCollection)
        Dim getAllowedRows As RowCollection
        Dim groupRowsChangedArgs As RowGroupRowsAddedEventArgs

        If Me._allowsRows = True AndAlso Not Me._collection Is Nothing Then

            getAllowedRows = New RowCollection

            If Not ObjectRows Is Nothing Then
                For Each obj As Row In ObjectRows
                    If Not Me._allowedRows.Contains(obj) Then
                        Call getAllowedRows.Add(obj)
                    End If
                Next
            End If

            ' The snapshot is cleared whether or not anything turned out to be added.
            Me._allowedRows = Nothing

            If getAllowedRows.Count > 0 Then
                groupRowsChangedArgs = New RowGroupRowsAddedEventArgs(Me, getAllowedRows)
                Call Me._collection.Model.OnRowGroupRowsAdded(groupRowsChangedArgs)

                If Me.HasParentGroup Then
                    Call Me.ParentGroup.OnRowsUpdated(getAllowedRows)
                End If

                If Me._raiseEvents Then
                    RaiseEvent RowGroupRowsAdded(Me, groupRowsChangedArgs)
                End If
            End If

        End If

        ' Runs even when nothing was added or the group does not allow rows.
        If Not Me._reference Is Nothing Then
            Call Me._reference.UpdateRows()
        End If

    End Sub

    ''' <summary>
    ''' Removed rows are found the other way round, as the snapshot minus the current Rows: a
    ''' snapshot of {A,B,C} with current rows {A} yields {B,C}. Unlike OnRowsUpdated, the parent
    ''' recomputes its own difference instead of receiving this list.
    ''' </summary>
    Friend Sub RemoveDeletedRows()
        Dim currentRows As RowReadOnlyCollection
        Dim allowedRows As RowCollection
        Dim groupRowsChangedArgs As RowGroupRowsRemovedEventArgs

        If Me._allowsRows = True AndAlso Not Me._collection Is Nothing Then

            currentRows = Me.Rows
            allowedRows = New RowCollection

            If Not Me._allowedRows Is Nothing Then
                For Each objReading As Row In Me._allowedRows
                    If Not currentRows.Contains(objReading) Then
                        Call allowedRows.Add(objReading)
                    End If
                Next
            End If

            Me._allowedRows = Nothing

            If allowedRows.Count > 0 Then
                groupRowsChangedArgs = New RowGroupRowsRemovedEventArgs(Me, allowedRows)
                Call Me._collection.Model.OnRowGroupRowsRemoved(groupRowsChangedArgs)

                If Me.HasParentGroup Then
                    Call Me.ParentGroup.RemoveDeletedRows()
                End If

                If Me._raiseEvents Then
                    RaiseEvent RowGroupRowsRemoved(Me, groupRowsChangedArgs)
                End If
            End If

        End If

        ' The IsUpdating check keeps the reference from being refreshed while it is already in the
        ' middle of an update.
        If Not Me._reference Is Nothing AndAlso Not Me._reference.IsUpdating Then
            Call Me._reference.UpdateRows()
        End If

    End Sub

    ''' <summary>
    ''' A disconnected or unclassified group accepts any row; otherwise the classification chain
    ''' decides.
    ''' </summary>
    Public Function IsRowAllowed(ByVal item As Row) As Boolean

        Dim getRowAllowed As Boolean


        If Me.IsConnected = False Then
            getRowAllowed = True
            Return getRowAllowed
        End If

        If Me.HasClassification = False Then

            getRowAllowed = True
        Else
            getRowAllowed = CanContainObject(Me.Classification, item)

        End If

        Return getRowAllowed
    End Function
    ''' <summary>
    ''' Walks from the given classification toward the root, and the first category found that
    ''' rejects the row makes the result False. A classification whose category is absent or allows
    ''' the row defers to its parent, and reaching the root without any rejection allows the row.
    ''' </summary>
    Private Function CanContainObject(ByVal getClassification As ClassificationBase, ByVal item As Row) As Boolean
        Dim getRowAllowed As Boolean
        Dim getCategory As RowGroupCategory = Nothing

        If Me._collection.Model.GroupCategories.TryGetCategory(getClassification, getCategory) AndAlso getCategory.IsRowAllowed(item) = False Then

            getRowAllowed = False

        ElseIf getClassification.HasParent = True Then

            getRowAllowed = CanContainObject(getClassification.Parent, item)

        Else

            getRowAllowed = True
        End If

        Return getRowAllowed

    End Function

    ''' <summary>
    ''' Checks ancestors before the classification itself, so getCategory ends up as the highest
    ''' category in the chain with ContainsUniqueRows. For Root&gt;Mid&gt;Leaf where only Mid and
    ''' Leaf are unique, a call on Leaf sets getCategory to Mid and returns True; False means no
    ''' such category exists in the chain.
    ''' </summary>
    Private Function CanContainObject(ByVal getClassification As ClassificationBase, ByRef getCategory As RowGroupCategory) As Boolean
        Dim getRowAllowed As Boolean
        Dim foundCategory As RowGroupCategory = Nothing

        If getClassification.HasParent = True AndAlso CanContainObject(getClassification.Parent, getCategory) Then

            getRowAllowed = True

        ElseIf Me._collection.Model.GroupCategories.TryGetCategory(getClassification, foundCategory) AndAlso foundCategory.ContainsUniqueRows Then

            getCategory = foundCategory
            getRowAllowed = True

        Else

            getRowAllowed = False
        End If

        Return getRowAllowed

    End Function

    Private Sub RemoveRowsFromChildren(ByVal objectReading As RowCollection, ByVal sourceGroup As RowGroupBase, ByVal category As RowGroupCategory, ByVal removeTracker As RowGroupsRemovedRows)

        RemoveRowsFromChildren(objectReading, sourceGroup, category.Classification, removeTracker)
    End Sub

    Private Sub RemoveRowsFromChildren(ByVal objectReading As RowCollection, ByVal sourceGroup As RowGroupBase, ByVal getClassification As ClassificationBase, ByVal removeTracker As RowGroupsRemovedRows)
        ' Visits every group with this classification, then repeats for each child classification,
        ' so the whole classification subtree is covered.
        For Each item As RowGroupBase In Me._collection.Model.Groups.GetGroupsByClassification(getClassification)

            Call Me.RemoveRowsFromChildren(objectReading, sourceGroup, item, removeTracker)

        Next

        If getClassification.HasChildren = True Then

            For Each getClass As ClassificationBase In getClassification.Children

                Call Me.RemoveRowsFromChildren(objectReading, sourceGroup, getClass, removeTracker)

            Next
        End If
    End Sub

    Private Sub RemoveRowsFromChildren(ByVal objectReading As RowCollection, ByVal sourceGroup As RowGroupBase, ByVal group As RowGroupBase, ByVal removeTracker As RowGroupsRemovedRows)

        Dim removedObj As RowReadOnlyCollection

        ' The source group keeps its rows and only manual groups are edited, but groups of other
        ' types are still descended into below.
        If Not group.Equals(sourceGroup) AndAlso group.GroupType = RowGroupType.Manual Then

            removedObj = CType(group, ManualRowGroup).RemoveRows(objectReading)

            If removedObj.Count > 0 Then
                ' Groups that lost nothing are left out of the tracker.
                removeTracker.Add(group, removedObj)
            End If

        End If

        If group.HasChildGroups = True Then

            For Each item As RowGroupBase In group.ChildGroups

                Call Me.RemoveRowsFromChildren(objectReading, sourceGroup, item, removeTracker)

            Next

        End If
    End Sub

#End Region

End Class

End Namespace
