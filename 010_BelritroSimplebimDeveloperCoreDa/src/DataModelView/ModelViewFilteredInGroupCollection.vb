Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModelView

''' <summary>
''' Represents a collection of <see cref="RowViewGroup">groups</see> of a <see cref="ModelView">model view</see>
''' being the ones filtered-in on a specific slicer.
''' </summary>
Public Class ModelViewFilteredInGroupCollection
    Implements IEnumerable(Of RowViewGroup)

    
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ModelViewFilteredInGroupCollection"/> class.
    ''' </summary>
    ''' <param name="parent">The model view.</param>
    Friend Sub New(parent As ModelView)
        ' The parent is kept both to resolve keys into groups and to report each filtered-in
        ' change back to the model view.
        _parent = parent
        ' Keys are held in a set, so a group can be filtered-in at most once and membership tests
        ' need no scan.
        _groupKeyValues = New HashSet(Of Integer)()
    End Sub

    ''' <summary>
    ''' Adds a group in the collection.
    ''' </summary>
    ''' <param name="item">The group to be added.</param>
    ''' <returns>True if the group is added to the collection correctly, false if is already in the collection.</returns>
    ''' <exception cref="ArgumentException">Thrown when the group is disposed.</exception>
    Public Function Add(item As RowViewGroup) As Boolean
        Dim added As Boolean = False
        ' The disposed check comes before the membership test, so a disposed group throws even
        ' when its key is already in the set.
        If item.IsDisposed Then Throw New ArgumentException("Group has been disposed.")
        If _groupKeyValues.Contains(item.KeyValue) = False Then
            _groupKeyValues.Add(item.KeyValue)
            ' The key goes into the set before the parent is told, so Contains already reports
            ' true while SetRowGroupFilteredInReference runs. A duplicate returns false here and
            ' the parent is not called again.
            _parent.OnRowViewGroupFilteredInStatusChanged(item, True)
            added = True
        End If

        Return added
    End Function

    ''' <summary>
    ''' Removes a group from the collection.
    ''' </summary>
    ''' <param name="item">The group to be removed.</param>
    ''' <returns>True if the group is removed from the collection correctly, false in other cases.</returns>
    ''' <exception cref="ArgumentException">Thrown when the group is disposed.</exception>
    Public Function Remove(item As RowViewGroup) As Boolean
        Dim removed As Boolean = False
        If item.IsDisposed Then Throw New ArgumentException("Group has been disposed.")
        If _groupKeyValues.Remove(item.KeyValue) = True Then
            ' The parent is told only when a key was actually in the set. Removing a group that is
            ' not filtered-in returns false and has no side effect.
            _parent.OnRowViewGroupFilteredInStatusChanged(item, False)
            removed = True
        End If

        Return removed
    End Function

    ''' <summary>
    ''' Removes a group from the collection.
    ''' </summary>
    ''' <param name="key">The group key.</param>
    ''' <returns>True if the group is removed from the collection correctly, false in other cases.</returns>
    Public Function Remove(key As GroupKey) As Boolean
        If _groupKeyValues.Remove(key.Value) = True Then
            ' The key is gone from the set by now, so the group is looked up directly in
            ' InScopeGroups rather than through Item, which would return Nothing. This overload
            ' has no disposed-group check.
            Dim removedMV As RowViewGroup = _parent.InScopeGroups(key)
            _parent.OnRowViewGroupFilteredInStatusChanged(removedMV, False)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Removes all the groups from the collection.
    ''' </summary>
    Public Sub Clear()
        If _groupKeyValues.Count > 0 Then
            _groupKeyValues.Clear()
            ' The parent is told only when there was something to clear, so clearing an empty
            ' collection does nothing.
            _parent.RaiseRowViewGroupFilteredInCleared()
        End If
    End Sub

    ''' <summary>
    ''' Removes the setter reference.
    ''' This shouldn't be called from outside this library.
    ''' </summary>
    Friend Sub RemoveSetterReference()
        ' Unlike Clear, this empties the key set without telling the parent. The parent's own
        ' filtered-in references are left as they are.
        _groupKeyValues.Clear()
    End Sub

    ''' <summary>
    ''' Gets the number of groups in the collection.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return _groupKeyValues.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets the first group in the collection.
    ''' </summary>
    ''' <value>The first group in the collection.</value>
    Public ReadOnly Property First() As RowViewGroup
        Get
            If _groupKeyValues.Count <> 0 Then
                ' HashSet gives no defined order, so this is whichever key the set yields first.
                ' It is not necessarily the group that was added first.
                Return _parent.InScopeGroups(_groupKeyValues.First())
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="RowViewGroup">group</see> for the specified <see cref="RowGroupBase">model group</see>.
    ''' If the group is not found, <c>null</c> is returned.
    ''' </summary>
    ''' <value>The group corresponding to the specified model group or null if not found.</value>
    Public ReadOnly Property Item(group As RowGroupBase) As RowViewGroup
        Get
            Return Item(group.KeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="RowViewGroup">group</see> for the specified <see cref="GroupKey">group key</see>.
    ''' If the group is not found, <c>null</c> is returned.
    ''' </summary>
    ''' <value>The group corresponding to the specified group key or null if not found.</value>
    Public ReadOnly Property Item(key As GroupKey) As RowViewGroup
        Get
            Return Item(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="RowViewGroup">group</see> for the specified <see cref="GroupKey">group key</see> value.
    ''' If the group is not found, <c>null</c> is returned.
    ''' </summary>
    ''' <value>The group corresponding to the specified group key or null if not found.</value>
    ''' <exception cref="System.ObjectDisposedException">Thrown when the object is disposed.</exception>
    Friend ReadOnly Property Item(groupKeyValue As Integer) As RowViewGroup
        Get
            ' Only this overload and TryGetGroup(Integer) check for disposal. The public Item and
            ' TryGetGroup overloads reach it through these calls.
            ThrowExceptionIfDisposed()
            If _groupKeyValues.Contains(groupKeyValue) Then
                Return _parent.InScopeGroups(groupKeyValue)
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the group is contained in the collection with the specified model group.
    ''' </summary>
    ''' <param name="group">The model group.</param>
    ''' <returns>True if group is contained in the collection; false otherwise.</returns>
    Public ReadOnly Property Contains(group As RowGroupBase) As Boolean
        Get
            Return Contains(group.KeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the group view is contained in the collection.
    ''' </summary>
    ''' <param name="groupView">The group view.</param>
    ''' <returns>True if group view is contained in the collection; false otherwise.</returns>
    Public ReadOnly Property Contains(groupView As RowViewGroup) As Boolean
        Get
            Return Contains(groupView.KeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the group is contained in the collection with the specified group key.
    ''' </summary>
    ''' <param name="key">The group key.</param>
    ''' <returns>True if group is contained in the collection; false otherwise.</returns>
    Public ReadOnly Property Contains(key As GroupKey) As Boolean
        Get
            Return Contains(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the group view is contained in the collection with the specified group key value.
    ''' </summary>
    ''' <param name="groupKeyValue">The group key value.</param>
    ''' <returns>True if group view is contained in the collection; false otherwise.</returns>
    Friend ReadOnly Property Contains(groupKeyValue As Integer) As Boolean
        Get
            Return _groupKeyValues.Contains(groupKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Gets the group view for the specified model group.
    ''' </summary>
    ''' <param name="modelGroup">The model group.</param>
    ''' <param name="group">The group view.</param>
    ''' <returns>True if the group view is found for the model group, false otherwise.</returns>
    Public Function TryGetGroup(modelGroup As RowGroupBase, ByRef group As RowViewGroup) As Boolean
        Return TryGetGroup(modelGroup.KeyValue, group)
    End Function

    ''' <summary>
    ''' Gets the group view for the specified group key.
    ''' </summary>
    ''' <param name="key">The group key.</param>
    ''' <param name="group">The group view.</param>
    ''' <returns>True if the group view is found for the group key, false otherwise.</returns>
    Public Function TryGetGroup(key As GroupKey, ByRef group As RowViewGroup) As Boolean
        Return TryGetGroup(key.Value, group)
    End Function

    ''' <summary>
    ''' Gets the group view for the specified group key value.
    ''' </summary>
    ''' <param name="groupKeyValue">The group key value.</param>
    ''' <param name="group">The group view.</param>
    ''' <returns>True if the group view is found for the group key value, false otherwise.</returns>
    ''' <exception cref="System.ObjectDisposedException">Thrown when the object is disposed.</exception>
    Friend Function TryGetGroup(groupKeyValue As Integer, ByRef group As RowViewGroup) As Boolean
        ThrowExceptionIfDisposed()
        ' When the key is not in the set, group is left unchanged rather than set to Nothing.
        ' Callers must go by the return value.
        If _groupKeyValues.Contains(groupKeyValue) Then
            group = _parent.InScopeGroups(groupKeyValue)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gets the <see cref="RowViewGroupCollection">groups collection</see> of the filtered-in groups from
    ''' the given collection of <see cref="RowGroupBase">model groups</see>.
    ''' </summary>
    ''' <param name="items">The group collection of a model to filter in according to the slicer.</param>
    ''' <returns>The groups with the key values of the filtered in row groups.</returns>
    Public Function GetFilteredInGroups(items As IEnumerable(Of RowGroupBase)) As RowViewGroupReadOnlyCollection
        ' This variable is reused across iterations. That is harmless because it is added only
        ' after TryGetGroup returns True for the current row group.
        Dim group As RowViewGroup = Nothing
        Dim result As RowViewGroupCollection = New RowViewGroupCollection()
        ' A Nothing argument gives an empty collection. Otherwise the result follows the order of
        ' items, and model groups that are not filtered-in are skipped.
        If Not items Is Nothing Then
            For Each rowGroup As RowGroupBase In items
                If TryGetGroup(rowGroup, group) Then
                    result.Add(group)
                End If
            Next
        End If

        Return result.AsReadOnly()
    End Function

    ''' <summary>
    ''' Parse the collection sees what groups are contained inside get their corresponding filtered in groups
    ''' the given collection of <see cref="RowGroupBase">model groups</see>.
    ''' </summary>
    ''' <param name="items">The group collection of a model to filter in according to the slicer.</param>
    ''' <returns>The groups with the key values of the filtered in row groups.</returns>
    Private Function GetModelViewGroupsAsList(items As IEnumerable(Of RowGroupBase)) As ReadOnlyCollection(Of RowViewGroup)
        Dim group As RowViewGroup = Nothing
        ' A plain List is used here, so an item that appears twice in items is added twice.
        Dim result As New List(Of RowViewGroup)()
        If Not items Is Nothing Then
            For Each rowGroup As RowGroupBase In items
                If TryGetGroup(rowGroup, group) Then
                    result.Add(group)
                End If
            Next
        End If

        Return result.AsReadOnly()
    End Function


    ''' <summary>
    ''' Gets the <see cref="RowViewGroupCollection">groups collection</see>.
    ''' </summary>
    ''' <returns>The root <see cref="RowViewGroup">groups</see> of the model.</returns>
    Public Function RootGroups() As RowViewGroupReadOnlyCollection
        ' The model gives the root groups of the whole model, and this narrows them to those in
        ' this collection. For example, five root groups with two of them filtered-in give a
        ' result of two.
        Dim m As RowGroupReadOnlyCollection = _parent.Model.Groups.RootGroups()
        Return GetFilteredInGroups(m)
    End Function

    ''' <summary>
    ''' Gets a collection of <see cref="RowViewGroup">groups</see>
    ''' based on a <see cref="ClassificationBase">classification</see>.
    ''' </summary>
    ''' <param name="item">The classification.</param>
    ''' <param name="includeChildClassifications">If set to <c>true</c> all groups classified
    ''' with the child classifications of the <paramref name="item"/> classification are returned.</param>
    ''' <returns>The group collection.</returns>
    Public Function GetGroupsByClassification(item As ClassificationBase, Optional includeChildClassifications As Boolean = False) As ReadOnlyCollection(Of RowViewGroup)
        Dim m As RowGroupReadOnlyCollection = _parent.Model.Groups.GetGroupsByClassification(item, includeChildClassifications)
        ' This returns a ReadOnlyCollection(Of RowViewGroup), unlike the other queries, which
        ' return a RowViewGroupReadOnlyCollection.
        Return GetModelViewGroupsAsList(m)
    End Function

    ''' <summary>
    ''' Gets a collection of <see cref="RowViewGroup">groups</see>
    ''' based on a <c>text</c>.
    ''' </summary>
    ''' <param name="name">The text.</param>
    ''' <param name="operator">String operation to apply to the name</param>
    ''' <param name="caseSensitive">Case sensitivity</param>
    ''' <returns>The group collection.</returns>
    Public Function GetGroupsByName(name As String, [operator] As StringOperator, caseSensitive As Boolean) As RowViewGroupReadOnlyCollection
        Dim m As RowGroupReadOnlyCollection = _parent.Model.Groups.GetGroupsByName(name, [operator], caseSensitive)
        Return GetFilteredInGroups(m)
    End Function

    ''' <summary>
    ''' Gets a collection of <see cref="RowViewGroup">groups</see>
    ''' based on a <see cref="ClassificationBase">classification</see> and a <c>text</c>.
    ''' </summary>
    ''' <param name="item">The classification.</param>
    ''' <param name="name">The text.</param>
    ''' <param name="operator">String operation to apply to the name</param>
    ''' <param name="caseSensitive">Case sensitivity</param>
    ''' <returns>The group collection.</returns>
    Public Function GetGroupsByClassificationAndName(item As ClassificationBase, name As String, [operator] As StringOperator, caseSensitive As Boolean) As RowViewGroupReadOnlyCollection
        Dim m As RowGroupReadOnlyCollection = _parent.Model.Groups.GetGroupsByClassificationAndName(item, name, [operator], caseSensitive)
        Return GetFilteredInGroups(m)
    End Function

    ''' <summary>
    ''' Gets a collection of <see cref="RowViewGroup">groups</see> that is not
    ''' classified with any <see cref="ClassificationBase">classification</see>.
    ''' </summary>
    ''' <returns>The group collection.</returns>
    Public Function GetUnclassifiedGroups() As RowViewGroupReadOnlyCollection
        Dim m As RowGroupReadOnlyCollection = _parent.Model.Groups.GetUnclassifiedGroups()
        Return GetFilteredInGroups(m)
    End Function

    ''' <summary>
    ''' Gets a collection of <see cref="RowViewGroup">groups</see> that is not
    ''' classified with any <see cref="ClassificationBase">classification</see> and starts with
    ''' a given <c>text</c>.
    ''' </summary>
    ''' <param name="name">The text.</param>
    ''' <param name="operator">String operation to apply to the name</param>
    ''' <param name="caseSensitive">Case sensitivity</param>
    ''' <returns>The group collection.</returns>
    Public Function GetUnclassifiedGroupsByName(name As String, [operator] As StringOperator, caseSensitive As Boolean) As RowViewGroupReadOnlyCollection
        Dim m As RowGroupReadOnlyCollection = _parent.Model.Groups.GetUnclassifiedGroupsByName(name, [operator], caseSensitive)
        Return GetFilteredInGroups(m)
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through the groups in the collection.
    ''' </summary>
    ''' <returns>An enumerator that can be used to iterate through the groups in the collection.</returns>
    Public Function GetEnumerator() As IEnumerator(Of RowViewGroup) Implements IEnumerable(Of RowViewGroup).GetEnumerator
        ' The enumerator receives the parent's InScopeGroups and this key set, and resolves keys
        ' to groups itself.
        Return New FilteredInGroupEnumerator(_parent.InScopeGroups, _groupKeyValues)
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through a collection.
    ''' </summary>
    ''' <returns>An enumerator object that can be used to iterate through the collection.</returns>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The non-generic enumerator delegates to the generic one, so both iterate the same way.
        Return Me.GetEnumerator()
    End Function

    Friend Sub Dispose()
        ' The guard makes repeated calls a no-op. Dropping the key set and the parent releases the
        ' references held by this collection.
        If Not IsDisposed Then
            _groupKeyValues = Nothing
            _parent = Nothing
            _isDisposed = True
        End If
    End Sub
    ''' <summary>
    ''' Gets a value indicating whether is disposed.
    ''' </summary>
    ''' <value><c>true</c> if is disposed; otherwise, <c>false</c>.</value>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Throws the exception if object is disposed is true.
    ''' </summary>
    ''' <exception cref="System.ObjectDisposedException"></exception>
    Private Sub ThrowExceptionIfDisposed()
        If IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
    End Sub

    Private _parent As ModelView
    ''' <summary>
    ''' Only the integer key values are stored here. Every read turns a key back into a group
    ''' through the parent's InScopeGroups, so the groups returned depend on what the parent holds
    ''' at that moment.
    ''' </summary>
    Private _groupKeyValues As HashSet(Of Integer)
    Private _isDisposed As Boolean

End Class
End Namespace
