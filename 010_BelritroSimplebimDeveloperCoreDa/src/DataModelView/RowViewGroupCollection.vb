' Holds the groups of a model view in a list keyed by each group's GroupKey, so callers can walk
' them in order or find one by key, either by integer value or by GroupKey. Groups can go stale
' when the view is rebuilt, and Refresh swaps each disposed group for the live group with the same
' key in the given ModelView, or drops it. The read-only properties build new collections from the
' groups on each read: the model groups behind them, or all of their filtered-in rows, kept in
' group order.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports System.Collections.ObjectModel

Namespace DataModelView

    ''' <summary>
    ''' Because keys come from KeyedCollection, adding a group whose key is already present throws
    ''' ArgumentException.
    ''' </summary>
    Public NotInheritable Class RowViewGroupCollection
        Inherits KeyedCollection(Of Identification.GroupKey, RowViewGroup)

#Region "Methods Section"

#Region "Construction / destruction"

#Region "Public methods"
        ''' <summary>
        ''' Creates a collection 
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' Creates a collection containing a single Item
        ''' </summary>
        ''' <param name="item" type="Belritro.Simplebim.Developer.Core.DataCube.DataModelView.RowViewGroup">
        ''' <para>
        ''' The Item to be added to the Collection.
        ''' </para>
        ''' </param>
        Public Sub New(ByVal item As RowViewGroup)
            Me.New
            Me.Add(item)
        End Sub
        ''' <summary>
        ''' Creates a collection by copying items from an Enumerable collection
        ''' </summary>
        ''' <param name="items" type="System.Collections.Generic.IEnumerable(Of RowViewGroup)">
        ''' <para>
        ''' The collection of items to be copied.
        ''' </para>
        ''' </param>
        Public Sub New(ByVal items As IEnumerable(Of RowViewGroup))
            Me.New

            For Each item As RowViewGroup In items
                ' A duplicate key among the items throws partway through, leaving the object
                ' unfinished.
                Me.Add(item)
            Next
        End Sub

#End Region ' Public Methods 

#End Region ' Construction / destruction

#Region "Core methods"

        ''' <summary>
        ''' The key is read once, when the item is added, so a group's Key must not change while the
        ''' group is in the collection, or lookups by key will miss it.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As RowViewGroup) As Identification.GroupKey
            Return item.Key
        End Function

        Public Function TryGetItem(ByVal keyValue As Integer, ByRef item As RowViewGroup) As Boolean
            ' KeyedCollection creates its lookup dictionary only when the first item is added, so
            ' an empty collection reports no match here instead of failing.
            If Me.Dictionary Is Nothing Then
                item = Nothing
                Return False
            End If

            ' A new GroupKey is built from the integer, so this finds a group only if GroupKey
            ' equality treats keys built from the same value as equal.
            Return Me.Dictionary.TryGetValue(New Identification.GroupKey(keyValue), item)
        End Function

        Public Function TryGetItem(ByVal key As Identification.GroupKey, ByRef item As RowViewGroup) As Boolean
            If Me.Dictionary Is Nothing Then
                item = Nothing
                Return False
            End If

            Return Me.Dictionary.TryGetValue(key, item)
        End Function

        ''' <summary>
        ''' Copies item from source
        ''' </summary>
        ''' <returns>
        ''' New collection containing the same items.
        ''' </returns>
        Public Function Clone() As RowViewGroupCollection
            ' The new collection holds the same group objects in the same order; the groups
            ' themselves are not cloned.
            Dim target As New RowViewGroupCollection()

            For Each item As RowViewGroup In Me
                target.Add(item)
            Next

            Return target
        End Function

        Public Function AsReadOnly() As RowViewGroupReadOnlyCollection
            Return New RowViewGroupReadOnlyCollection(Me)
        End Function

        ''' <summary>
        ''' Replaces disposed groups with the current groups of the model view, or removes them when no longer found
        ''' </summary>
        Public Sub Refresh(ByVal parent As ModelView, ByVal filteredInOnly As Boolean)
            ' Both holders are created only when the first disposed group is found, so a
            ' collection with no disposed groups allocates nothing.
            Dim groupsToReplace As Dictionary(Of Identification.GroupKey, RowViewGroup) = Nothing
            Dim keysToRemove As List(Of Identification.GroupKey) = Nothing
            Dim newGroup As RowViewGroup = Nothing

            ' Changes are only recorded during this loop and applied after it, because changing
            ' the collection while For Each is walking it would throw InvalidOperationException.
            For Each group As RowViewGroup In Me
                If group.IsDisposed Then
                    ' The flag picks where a replacement is looked up: only the parent's
                    ' filtered-in groups, or all of its in-scope groups.
                    If filteredInOnly Then
                        If parent.FilteredInGroups.TryGetGroup(group.Key, newGroup) Then
                            If groupsToReplace Is Nothing Then
                                groupsToReplace = New Dictionary(Of Identification.GroupKey, RowViewGroup)()
                            End If
                            ' Keys are unique in this collection, so the same key is never added
                            ' to this dictionary twice.
                            groupsToReplace.Add(group.Key, newGroup)
                        Else
                            If keysToRemove Is Nothing Then
                                keysToRemove = New List(Of Identification.GroupKey)()
                            End If
                            keysToRemove.Add(group.Key)
                        End If
                    Else
                        If parent.InScopeGroups.TryGetGroup(group.Key, newGroup) Then
                            If groupsToReplace Is Nothing Then
                                groupsToReplace = New Dictionary(Of Identification.GroupKey, RowViewGroup)()
                            End If
                            groupsToReplace.Add(group.Key, newGroup)
                        Else
                            If keysToRemove Is Nothing Then
                                keysToRemove = New List(Of Identification.GroupKey)()
                            End If
                            keysToRemove.Add(group.Key)
                        End If
                    End If
                End If
            Next

            If groupsToReplace IsNot Nothing Then
                ' Example: groups 1, 2, 3 with 2 and 3 disposed, and the parent has only a group
                ' 2: the new group 2 goes into index 1, so the order stays 1, 2, and 3 is then
                ' removed.
                For Each pair As KeyValuePair(Of Identification.GroupKey, RowViewGroup) In groupsToReplace
                    ' The disposed group equals nothing, not even itself, so IndexOf cannot find it;
                    ' its position is found by key.
                    For index As Integer = 0 To Me.Count - 1
                        If Me(index).Key = pair.Key Then
                            Me.SetItem(index, pair.Value)
                            Exit For
                        End If
                    Next
                Next
            End If

            ' Removals run after replacements, so the indexes found in the loop above are not
            ' shifted by removals first.
            If keysToRemove IsNot Nothing Then
                For Each key As Identification.GroupKey In keysToRemove
                    Me.Remove(key)
                Next
            End If
        End Sub

#End Region ' Core methods

#End Region ' Methods

#Region "Properties Section"

        Public ReadOnly Property First As RowViewGroup
            Get
                ' An empty collection gives Nothing instead of the exception the indexer would
                ' throw.
                If Me.Count <> 0 Then
                    Return Me(0)
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Each read builds a new collection, so its cost grows with the number of groups, and
        ''' later changes here do not show in a result already returned.
        ''' </summary>
        Public ReadOnly Property ModelGroups As RowGroupReadOnlyCollection
            Get
                Dim groups As New RowGroupCollection()

                For Each group As RowViewGroup In Me
                    groups.Add(group.ModelGroup)
                Next

                Return groups.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Each group's filtered-in rows are passed to Add in group order, gathered into a new
        ''' collection on every read.
        ''' </summary>
        Public ReadOnly Property FilteredInRowViews As RowViewReadOnlyCollection
            Get
                Dim rows As New RowViewCollection()

                For Each group As RowViewGroup In Me
                    rows.Add(group.FilteredInRows)
                Next

                Return rows.AsReadOnly()
            End Get
        End Property

#End Region ' Properties

    End Class

End Namespace
