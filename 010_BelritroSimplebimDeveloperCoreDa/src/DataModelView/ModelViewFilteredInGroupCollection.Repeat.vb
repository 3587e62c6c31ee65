' Tracks which of a model view's in-scope groups are currently filtered in. It stores only their
' integer group key values and resolves each key back to a RowViewGroup through the parent's
' InScopeGroups whenever a group is requested. Public Add, Remove and Clear also notify the parent
' through SetGroupFilteredInState or ClearFilteredInState. The Friend Remove(Integer) and
' ClearWithoutRestore change only the key set. Lookups, enumeration and classification queries all
' read the same key set, and they assume every key in it resolves in the parent's in-scope
' collection.
Imports System.Collections.ObjectModel

Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel


Namespace DataModelView

    Public Class ModelViewFilteredInGroupCollection
        Implements IEnumerable(Of RowViewGroup)

        Private mParent As ModelView
        ''' <summary>
        ''' Only key values are stored, so membership tests are hash lookups and a group can be
        ''' filtered in at most once.
        ''' </summary>
        Private mFilteredInGroupKeyValues As HashSet(Of Integer)

        Friend Sub New(ByVal parent As ModelView)
            Me.mParent = parent
            Me.mFilteredInGroupKeyValues = New HashSet(Of Integer)
        End Sub

        Public Function Add(ByVal item As RowViewGroup) As Boolean
            If item.IsDisposed Then
                Throw New System.ArgumentException(My.Resources.E00002_GroupIsDisposed)
            End If
            ' A duplicate key returns False without notifying the parent, so the filtered-in state
            ' is set only once per group.
            If Me.mFilteredInGroupKeyValues.Contains(item.GroupKeyValue) Then Return False
            Me.mFilteredInGroupKeyValues.Add(item.GroupKeyValue)
            mParent.SetGroupFilteredInState(item, True)
            Return True
        End Function

        Public Function Remove(ByVal item As RowViewGroup) As Boolean
            If item.IsDisposed Then
                Throw New System.ArgumentException(My.Resources.E00002_GroupIsDisposed)
            End If
            ' When the key was not present, the function ends without a Return and yields False,
            ' the Boolean default, and the parent is not notified.
            If Me.mFilteredInGroupKeyValues.Remove(item.GroupKeyValue) = True Then
                mParent.SetGroupFilteredInState(item, False)
                Return True
            End If
        End Function

        Public Function Remove(ByVal key As GroupKey) As Boolean
            Dim item As RowViewGroup
            If Me.mFilteredInGroupKeyValues.Remove(key.Value) = True Then
                ' Only a key is given, so the group passed to the parent is fetched from the
                ' in-scope collection after its key has been removed.
                item = CType(mParent.InScopeGroups.Item(key), RowViewGroup)
                mParent.SetGroupFilteredInState(item, False)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Removes only the key and does not call SetGroupFilteredInState, so any notification of
        ''' the parent is left to the caller.
        ''' </summary>
        Friend Function Remove(ByVal groupKeyValue As Integer) As Boolean
            Return Me.mFilteredInGroupKeyValues.Remove(groupKeyValue)
        End Function

        Public Sub Clear()
            ' The parent is told to clear its filtered-in state only when something was filtered
            ' in, so clearing an empty collection does nothing.
            If Me.mFilteredInGroupKeyValues.Count > 0 Then
                Me.mFilteredInGroupKeyValues.Clear()
                mParent.ClearFilteredInState()
            End If
        End Sub

        ''' <summary>
        ''' Empties the key set without calling ClearFilteredInState, so the parent's filtered-in
        ''' state is left as it was.
        ''' </summary>
        Friend Sub ClearWithoutRestore()
            Me.mFilteredInGroupKeyValues.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Me.mFilteredInGroupKeyValues.Count
            End Get
        End Property

        Public ReadOnly Property First() As RowViewGroup
            Get
                If Me.mFilteredInGroupKeyValues.Count = 0 Then Return Nothing
                ' HashSet enumeration order is not defined, so this returns an arbitrary
                ' filtered-in group rather than necessarily the first one added.
                Return CType(mParent.InScopeGroups.Item(System.Linq.Enumerable.First(mFilteredInGroupKeyValues)), RowViewGroup)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal group As RowGroupBase) As RowViewGroup
            Get
                Return CType(Me.Item(group.GroupKeyValue), RowViewGroup)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As GroupKey) As RowViewGroup
            Get
                Return CType(Me.Item(key.Value), RowViewGroup)
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for a key that is not filtered in rather than throwing. A filtered-in
        ''' key is resolved through the parent's in-scope groups.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal groupKeyValue As Integer) As RowViewGroup
            Get
                Me.VerifyDisposed()
                Dim group As RowViewGroup
                If Me.mFilteredInGroupKeyValues.Contains(groupKeyValue) = False Then
                    Return Nothing
                End If
                group = CType(mParent.InScopeGroups.Item(groupKeyValue), RowViewGroup)
                Return group
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal group As RowGroupBase) As Boolean
            Get
                Return Me.Contains(group.GroupKeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal groupView As RowViewGroup) As Boolean
            Get
                Return Me.Contains(groupView.GroupKeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal key As GroupKey) As Boolean
            Get
                Return Me.Contains(key.Value)
            End Get
        End Property

        Friend ReadOnly Property Contains(ByVal groupKeyValue As Integer) As Boolean
            Get
                Return Me.mFilteredInGroupKeyValues.Contains(groupKeyValue)
            End Get
        End Property

        Public Overloads Function TryGetGroup(ByVal modelGroup As RowGroupBase, ByRef group As RowViewGroup) As Boolean
            Return Me.TryGetGroup(modelGroup.GroupKeyValue, group)
        End Function

        Public Overloads Function TryGetGroup(ByVal key As GroupKey, ByRef group As RowViewGroup) As Boolean
            Return Me.TryGetGroup(key.Value, group)
        End Function

        ''' <summary>
        ''' Leaves group unchanged and returns False when the key is not filtered in, so callers
        ''' must test the result before using group.
        ''' </summary>
        Friend Overloads Function TryGetGroup(ByVal groupKeyValue As Integer, ByRef group As RowViewGroup) As Boolean
            Me.VerifyDisposed()
            If Me.mFilteredInGroupKeyValues.Contains(groupKeyValue) = False Then
                Return False
            End If
            group = CType(mParent.InScopeGroups.Item(groupKeyValue), RowViewGroup)
            Return True
        End Function

        ''' <summary>
        ''' Scans every filtered-in group and skips those without a classification. With
        ''' includeChildren, a group also matches when its classification IsDescendantOf item. The
        ''' result wraps a new local list, so later filter changes do not alter it.
        ''' </summary>
        Public Function GetGroupsByClassification(ByVal item As ClassificationBase, Optional ByVal includeChildren As Boolean = False) As System.Collections.ObjectModel.ReadOnlyCollection(Of RowViewGroup)
            Dim groupKeyValue As Integer
            Dim result As New List(Of RowViewGroup)
            Dim group As RowViewGroup
            For Each groupKeyValue In Me.mFilteredInGroupKeyValues
                group = Me.mParent.InScopeGroups.Item(groupKeyValue)
                If group.ModelGroup.HasClassification = True Then
                    If includeChildren = True Then
                        If group.ModelGroup.Classification Is item OrElse group.ModelGroup.Classification.IsDescendantOf(item) Then result.Add(group)
                    Else
                        If group.ModelGroup.Classification Is item Then result.Add(group)
                    End If
                End If
            Next
            Return result.AsReadOnly
        End Function

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowViewGroup) Implements System.Collections.Generic.IEnumerable(Of RowViewGroup).GetEnumerator
            ' Each call creates a new enumerator over the live key set and the parent's current
            ' in-scope groups.
            Return New FilteredInGroupEnumerator(mParent.InScopeGroups, Me.mFilteredInGroupKeyValues)
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#Region "IDisposable Support"

        Friend Sub Dispose()
            ' A repeated call returns at once, so Dispose can be called more than once.
            ' Afterwards, Item and TryGetGroup throw ObjectDisposedException through
            ' VerifyDisposed.
            If Me.IsDisposed = True Then Return
            Me.mFilteredInGroupKeyValues = Nothing
            Me.mParent = Nothing
            Me.mIsDisposed = True
        End Sub

        Private mIsDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.mIsDisposed
            End Get
        End Property

        Private Sub VerifyDisposed()
            If Me.IsDisposed = True Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
