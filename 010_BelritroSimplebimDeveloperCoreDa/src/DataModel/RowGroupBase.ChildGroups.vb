' Manages a row group's links to its child groups, gathers rows across its group tree, and
' replaces its local rows with change notification. Child links live in a set, and at most one of
' them may be an UngroupedRowGroup. Tree walks refresh each group's local rows before reading
' them. Replacing rows notifies the model first, then refreshes the ungrouped child, and raises
' the event only when row events are enabled.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Namespace DataModel
Partial Public MustInherit Class RowGroupBase
    Implements IDisposable
    ''' <summary>
    ''' Groups added through AddChild; membership makes a repeated add a no-op.
    ''' </summary>
    Private _connected As HashSet(Of RowGroupBase)
    ''' <summary>
    ''' The single UngroupedRowGroup among the connected children; a second one makes AddChild
    ''' throw.
    ''' </summary>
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
            ' Select Case True takes the first true case, so an ungrouped group never qualifies
            ' even if it allows local rows.
            Select Case True
                Case TypeOf Me Is UngroupedRowGroup
                    Return False
                Case CanHaveLocalRows
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region 'CanHaveUngrouped
#End Region 'Ungrouped
    Public Function GetGroupCategories() As ReadOnlyCollection(Of RowGroupCategory)
        Dim result As New List(Of RowGroupCategory)
        ' Returns an empty list unless the group is connected and classified.
        If IsConnected AndAlso HasClassification Then
            GetClassCategories(Classification, result)
        End If
        Return result.AsReadOnly
    End Function
    Private Sub GetClassCategories(classification As ClassificationBase, result As List(Of RowGroupCategory))
        Dim category As RowGroupCategory = Nothing
        ' Recursing to the parent before adding puts the categories root first: a class C under
        ' parent P yields the category for P, then the one for C. A class with no category is
        ' skipped.
        If classification.HasParent Then
            GetClassCategories(classification.Parent, result)
        End If
        If _modelRowGroups.Model.GroupCategories.TryGetCategory(classification, category) Then
            result.Add(category)
        End If
    End Sub

#Region "ChildGroups"
    Friend Sub RemoveChild(row As Row)
        RemoveRowInternal(row)
    End Sub
    Friend Function AddChild(childGroup As RowGroupBase) As Boolean
        ' Checked before the ungrouped test, so re-adding the current ungrouped group returns True
        ' instead of throwing.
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
    ''' Returns whether the group was in the connected set; it clears _ungrouped only when it is
    ''' that same instance.
    ''' </summary>
    Private Function RemoveChild(childGroup As RowGroupBase) As Boolean
        If _ungrouped IsNot Nothing Then
            If _ungrouped Is childGroup Then
                _ungrouped = Nothing
            End If
        End If
        Return _connected.Remove(childGroup)
    End Function
    Private Sub UpdateGroupRows(rows As RowCollection, indices As HashSet(Of Integer))
        UpdateRowsIfNeeded()
        rows.Merge(_rowsLocal)
        ' The key is recorded before descending, so a group reached again through another path or
        ' a cycle is merged only once.
        indices.Add(Me.KeyValue)
        If HasChildGroups Then
            For Each childGroup In ChildGroups
                If Not indices.Contains(childGroup.KeyValue) Then
                    childGroup.UpdateGroupRows(rows, indices)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Depth first, it stops at the first group with local rows; visited keys keep it from
    ''' re-entering a group.
    ''' </summary>
    Private Function HasRowsInTree(visited As HashSet(Of Integer)) As Boolean
        UpdateRowsIfNeeded()
        visited.Add(Me.KeyValue)
        If _rowsLocal.Count > 0 Then
            Return True
        ElseIf HasChildGroups Then
            For Each child In ChildGroups
                If Not visited.Contains(child.KeyValue) Then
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
    ''' No visited set is kept, so a group reachable by two paths adds its local count once per
    ''' path.
    ''' </summary>
    Private Function GetTotalRowCount() As Integer
        Dim rowCount As Integer
        UpdateRowsIfNeeded()
        rowCount = _rowsLocal.Count
        If HasChildGroups Then
            For Each childGroup In ChildGroups
                rowCount += childGroup.GetTotalRowCount
            Next
        End If
        Return rowCount
    End Function
#End Region 'ChildGroups
#Region "Rows"
    Protected Sub SetRowsInternal(items As RowCollection, silent As Boolean)
        ' When the same rows are already present in the same order, nothing changes and no
        ' notification is sent, even if silent is False.
        If Me._rowsLocal.SequenceEqual(items) Then
            Return
        End If
        Me._rowsLocal.Clear()
        For Each row As Row In items
            Me._rowsLocal.Add(row)
        Next
        ' A silent set updates the rows but skips the model callback, the ungrouped refresh and
        ' the event.
        If silent Then
            Return
        End If
        NotifyRowsSet()
    End Sub
    Private Sub NotifyRowsSet()
        Dim args As RowGroupRowsSetEventArgs
        args = New RowGroupRowsSetEventArgs(Me)
        ' A group without a model collection skips the model callback but still refreshes its
        ' ungrouped child.
        If Me._modelRowGroups IsNot Nothing Then
            Me._modelRowGroups.Model.OnRowGroupRowsSet(args)
        End If
        If Me._ungrouped IsNot Nothing Then
            Me._ungrouped.UpdateRows()
        End If
        If Me._raiseRowEvents = True Then
            RaiseEvent RowGroupRowsSet(Me, args)
        End If
    End Sub
#End Region 'Rows
End Class
End Namespace
