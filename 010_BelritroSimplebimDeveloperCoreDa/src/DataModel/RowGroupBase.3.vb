Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Namespace DataModel
Partial Public MustInherit Class RowGroupBase
    Implements IDisposable
    ''' <summary>
    ''' Identifies this group in the visited sets of the tree walks, so a group reached by more than
    ''' one path is handled once.
    ''' </summary>
    Private _rowsIndex As Integer
    Private _connected As HashSet(Of RowGroupBase)
    Private _ungrouped As UngroupedRowGroup
    Private _childCollectRows As Boolean
    Private _modelRowGroups As ModelRowGroupCollection
    Private _raiseRowEvents As Boolean
    Public Event RowGroupRowsAdded As RowGroupRowsAddedEventHandler
    Public Event RowGroupRowsSet As RowGroupRowsSetEventHandler
    Public Event RowGroupRowsRemoved As RowGroupRowsRemovedEventHandler
    Public Event RowGroupRowsCleared As RowGroupRowsClearedEventHandler
#Region "Ungrouped"
#Region "CanHaveUngrouped"
    Public ReadOnly Property CanHaveUngrouped() As Boolean
        Get
            Select Case True
                Case TypeOf Me Is UngroupedRowGroup
                    Return False
                Case AllowsUngrouped
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region 'CanHaveUngrouped
    Public ReadOnly Property HasUngrouped As Boolean
        Get
            Return _ungrouped IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property Ungrouped As UngroupedRowGroup
        Get
            Return _ungrouped
        End Get
    End Property
    ''' <summary>
    ''' Returns the existing child first. Returns False when this group may not have one or is not
    ''' attached to a model, and then leaves ungrouped unchanged.
    ''' </summary>
    Public Function TryGetOrAddUngrouped(ByRef ungrouped As UngroupedRowGroup) As Boolean
        If HasUngrouped Then
            ungrouped = _ungrouped
            Return True
        ElseIf Not CanHaveUngrouped Then
            Return False
        ElseIf _modelRowGroups Is Nothing Then
            Return False
        Else
            ungrouped = New UngroupedRowGroup(Me, "Ungrouped")
            ' _ungrouped is set only in AddChild, so the new group becomes the Ungrouped child
            ' through this registration.
            ungrouped.MakeChildOf(Me)
            ' The child takes this group's classification, so it resolves to the same categories.
            If HasClassification Then
                ungrouped.Classification = Classification
            End If
            Return True
        End If
    End Function
#End Region 'Ungrouped
    ''' <summary>
    ''' Categories run from the root classification down, because the parent is visited before the
    ''' child. The list is empty when the group is not connected or has no classification.
    ''' </summary>
    Public Function GetGroupCategories() As ReadOnlyCollection(Of RowGroupCategory)
        Dim result As New List(Of RowGroupCategory)
        If IsConnected AndAlso HasClassification Then
            GetClassCategories(Classification, result)
        End If
        Return result.AsReadOnly
    End Function
    Private Sub GetClassCategories(classification As ClassificationBase, result As List(Of RowGroupCategory))
        Dim category As RowGroupCategory = Nothing
        If classification.HasParent Then
            GetClassCategories(classification.Parent, result)
        End If
        ' Classifications without a category are skipped, so the list can be shorter than the
        ' classification chain.
        If _modelRowGroups.DbModelRowGroupCollection.GroupCategories.TryGetCategory(classification, category) Then
            result.Add(category)
        End If
    End Sub

#Region "ChildGroups"
    Friend Sub RemoveChild(row As Row)
        RemoveRowInternal(row)
    End Sub
    ''' <summary>
    ''' A child that is already connected returns True at once. A second, different ungrouped child
    ''' throws.
    ''' </summary>
    Friend Function AddChild(childGroup As RowGroupBase) As Boolean
        If _connected.Contains(childGroup) Then
            Return True
        ElseIf TypeOf childGroup Is UngroupedRowGroup Then
            If _ungrouped IsNot Nothing Then
                Throw New ArgumentException($"Group ""{Name}"" already has an ""{childGroup.GetType.Name}""")
            Else
                _ungrouped = DirectCast(childGroup, UngroupedRowGroup)
            End If
        End If
        _connected.Add(childGroup)
        Return True
    End Function
    ''' <summary>
    ''' Returns False when the group was not a child. The Ungrouped reference is cleared only if it
    ''' is this group.
    ''' </summary>
    Private Function RemoveChild(childGroup As RowGroupBase) As Boolean
        If _ungrouped IsNot Nothing Then
            If _ungrouped Is childGroup Then
                _ungrouped = Nothing
            End If
        End If
        Return _connected.Remove(childGroup)
    End Function
    ''' <summary>
    ''' Merges this group's rows, then each child's. The indices set stops a shared child from being
    ''' merged twice.
    ''' </summary>
    Private Sub UpdateGroupRows(rows As RowCollection, indices As HashSet(Of Integer))
        UpdateRowsIfNeeded()
        rows.Merge(_rows)
        indices.Add(_rowsIndex)
        If HasChildGroups Then
            For Each childGroup In ChildGroups
                If Not indices.Contains(childGroup.GetRowsIndex()) Then
                    childGroup.UpdateGroupRows(rows, indices)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Stops at the first group with any rows.
    ''' </summary>
    Private Function HasRowsInTree(visited As HashSet(Of Integer)) As Boolean
        UpdateRowsIfNeeded()
        visited.Add(_rowsIndex)
        If _rows.Count > 0 Then
            Return True
        ElseIf HasChildGroups Then
            For Each child In ChildGroups
                If Not visited.Contains(child.GetRowsIndex()) Then
                    If child.HasRowsInTree(visited) Then
                        Return True
                    End If
                End If
            Next
            Return False
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' No visited set is used here, so a group reachable through two parents is counted once per
    ''' path.
    ''' </summary>
    Private Function GetTotalRowCount() As Integer
        Dim rowCount As Integer
        UpdateRowsIfNeeded()
        rowCount = _rows.Count
        If HasChildGroups Then
            For Each childGroup In ChildGroups
                rowCount += childGroup.GetTotalRowCount
            Next
        End If
        Return rowCount
    End Function
#End Region 'ChildGroups
#Region "Rows"
    Protected Sub SetCollectRowsFromChildGroups(value As Boolean)
        _childCollectRows = value
    End Sub
    Public ReadOnly Property GroupProperties As RowGroupPropertyCollection
        Get
            Return _groupProperties
        End Get
    End Property
    ''' <summary>
    ''' Keys in the source overwrite the same keys here. Keys found only here are kept.
    ''' </summary>
    Public Sub CopyGroupProperties(source As RowGroupBase)
        Dim property_ As RowGroupProperty
        For Each property_ In source.GroupProperties
            Me.GroupProperties.SetValue(property_.Key, property_.Value)
        Next
    End Sub
    Protected Friend ReadOnly Property RowsInternal As RowCollection
        Get
            Return _rows
        End Get
    End Property
    Protected Function AddRowInternal(item As Row) As Boolean
        Dim rowsRemoved As New RowGroupsRemovedRows
        Dim row(0) As Row
        row(0) = item
        ' True only when the row was not already present and was allowed.
        Return AddRowsInternal(row, rowsRemoved).Count = 1
    End Function
    Protected Function AddRowsInternal(items As IEnumerable(Of Row)) As RowCollection
        Dim rowsRemoved As New RowGroupsRemovedRows
        Return AddRowsInternal(items, rowsRemoved)
    End Function
    Protected Function AddRowsInternal(items As IEnumerable(Of Row), removed As RowGroupsRemovedRows) As RowCollection
        Dim args As RowGroupRowsAddedEventArgs
        Dim addedOwn As RowCollection
        Dim result As RowCollection
        Dim tableKey As HashSet(Of Integer)
        Dim scriptedTableKey As HashSet(Of Integer)
        Dim category As RowGroupCategory = Nothing
        ' While scripting, the whole row set is replaced by items without checks or events, and
        ' the full collection is returned, not just the added rows.
        If Me._modelRowGroups IsNot Nothing AndAlso Me._modelRowGroups.DbModelRowGroupCollection.Cube.IsScripting Then
            Me._rows = New RowCollection(items)
            result = Me._rows
            Return result
        End If
        ' IsRowAllowed runs once per table key per call. Accepted keys go to tableKey and rejected
        ' ones to scriptedTableKey. For example, five rows sharing one key cost a single check.
        tableKey = New HashSet(Of Integer)
        scriptedTableKey = New HashSet(Of Integer)
        Me.EnsureRowsUpdated()
        addedOwn = New RowCollection
        For Each row As Row In items
            ' Rows already present are skipped, so they raise no event again.
            If Me._rows(row) Then
                Continue For
            End If
            If scriptedTableKey.Contains(row.TableKeyValue) Then
                Continue For
            End If
            If tableKey.Contains(row.TableKeyValue) Then
                Me._rows.Add(row)
                addedOwn.Add(row)
            Else
                If Me.IsRowAllowed(row) Then
                    tableKey.Add(row.TableKeyValue)
                    Me._rows.Add(row)
                    addedOwn.Add(row)
                Else
                    scriptedTableKey.Add(row.TableKeyValue)
                    Continue For
                End If
            End If
        Next
        ' Notifications go out only when something was added: the model, the parent group,
        ' subscribers, then the category parent, with the Ungrouped refresh last.
        If addedOwn.Count > 0 Then
            args = New RowGroupRowsAddedEventArgs(Me, addedOwn)
            If Me._modelRowGroups IsNot Nothing Then
                Me._modelRowGroups.DbModelRowGroupCollection.ThrowEvent_RowGroupRowsAdded(args)
            End If
            If Me.HasParentGroup Then
                Me.ParentGroup.OnChildGroupRowsAdded(addedOwn)
            End If
            If Me._raiseRowEvents Then
                RaiseEvent RowGroupRowsAdded(Me, args)
            End If
            If Me.HasClassification = True AndAlso Me.TryGetRowGroupCategory(Me.Classification, category) Then
                Me.AddRowsToParent(addedOwn, Me, category, removed)
            End If
            If Me._ungrouped IsNot Nothing Then
                Me._ungrouped.AssignRows()
            End If
        End If
        result = addedOwn
        Return result
    End Function
    Protected Sub SetRowsInternal(items As RowCollection, silent As Boolean)
        ' The comparison depends on order, so the same rows in a different order still count as a
        ' change.
        If Me._rows.SequenceEqual(items) Then
            Return
        End If
        Me._rows.Clear()
        For Each row As Row In items
            Me._rows.Add(row)
        Next
        ' A silent set also skips the Ungrouped refresh.
        If silent Then
            Return
        End If
        NotifyRowsSet()
    End Sub
    ''' <summary>
    ''' Unlike add and remove, the parent group is not notified here.
    ''' </summary>
    Private Sub NotifyRowsSet()
        Dim args As RowGroupRowsSetEventArgs
        args = New RowGroupRowsSetEventArgs(Me)
        If Me._modelRowGroups IsNot Nothing Then
            Me._modelRowGroups.DbModelRowGroupCollection.ThrowEvent_RowGroupRowsSet(args)
        End If
        If Me._ungrouped IsNot Nothing Then
            Me._ungrouped.AssignRows()
        End If
        If Me._raiseRowEvents = True Then
            RaiseEvent RowGroupRowsSet(Me, args)
        End If
    End Sub
    Protected Function RemoveRowInternal(item As Row) As Boolean
        Dim args(0) As Row
        If Not Me._rows(item) Then
            Return False
        End If
        args(0) = item
        Return RemoveRowsInternal(args).Count > 0
    End Function
    Protected Function RemoveRowsInternal(items As IEnumerable(Of Row)) As RowReadOnlyCollection
        Dim removed As RowCollection
        Dim args As RowGroupRowsRemovedEventArgs
        Dim found As Boolean
        removed = New RowCollection
        ' The first pass checks that at least one item is a member before any update work. Items
        ' is enumerated twice, so it must yield the same rows each time.
        If Me._rows.Count > 0 Then
            For Each row As Row In items
                If Me._rows(row) Then
                    found = True
                    Exit For
                End If
            Next
        End If
        If found Then
            Me.EnsureRowsUpdated()
            For Each row As Row In items
                If Me._rows.Remove(row) Then
                    removed.Add(row)
                End If
            Next
            If removed.Count > 0 Then
                args = New RowGroupRowsRemovedEventArgs(Me, removed)
                If Me._modelRowGroups IsNot Nothing Then
                    Me._modelRowGroups.DbModelRowGroupCollection.ThrowEvent_RowGroupRowsRemoved(args)
                End If
                If Me.HasParentGroup Then
                    ' The parent is told that rows were removed, but not which ones.
                    Me.ParentGroup.OnChildGroupRowsRemoved()
                End If
                If Me._raiseRowEvents = True Then
                    RaiseEvent RowGroupRowsRemoved(Me, args)
                End If
                If Me._ungrouped IsNot Nothing Then
                    Me._ungrouped.AssignRows()
                End If
            End If
        End If
        Return removed.AsReadOnly
    End Function
    Protected Sub ClearRowsInternal()
        Dim args As RowGroupRowsClearedEventArgs
        ' Clearing an empty group raises nothing.
        If Not Me.HasLocalRows Then
            Return
        End If
        args = New RowGroupRowsClearedEventArgs(Me, Me._rows)
        Me._rows.Clear()
        If Me._modelRowGroups IsNot Nothing Then
            Me._modelRowGroups.DbModelRowGroupCollection.ThrowEvent_RowGroupRowsCleared(args)
        End If
        If Me._raiseRowEvents = True Then
            RaiseEvent RowGroupRowsCleared(Me, args)
        End If
        If Me._ungrouped IsNot Nothing Then
            Me._ungrouped.AssignRows()
        End If
    End Sub
#End Region 'Rows
End Class
End Namespace
