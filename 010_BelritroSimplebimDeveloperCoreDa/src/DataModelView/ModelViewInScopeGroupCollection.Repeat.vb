Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    ''' <summary>
    ''' Holds the row groups in scope for one ModelView. m_List keeps insertion order for
    ''' enumeration, and m_DicPerGroupKey gives lookup by key value. Both must always hold the same
    ''' entries.
    ''' </summary>
    Public Class ModelViewInScopeGroupCollection
        Implements IEnumerable(Of RowViewGroup)

#Region "fields"
        '==============================================================================
        'parent
        Private m_modelView As ModelView
        'datas
        Private m_List As List(Of RowViewGroup) '.net derived list of Group Mappings
        ''' <summary>
        ''' Keyed by the Int32 key value, so a group and its mapping resolve to the same entry.
        ''' </summary>
        Private m_DicPerGroupKey As Dictionary(Of Int32, RowViewGroup) '.net derived dictionary of group Mappings using the groupkey as index
        ' private flag for the IsDisposed property
        Private m_IsDisposed As Boolean = False
#End Region 'fields

#Region "constructors"
        '==============================================================================
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent"></param>
        Friend Sub New(ByVal parent As ModelView)
            ' The parent is kept so that adds, clears and removals can be reported back to the
            ' view.
            m_modelView = parent
            m_List = New List(Of RowViewGroup)
            m_DicPerGroupKey = New Dictionary(Of Int32, RowViewGroup)
        End Sub 'New

#End Region 'constructors

#Region "properties"
        '==============================================================================

        ''' <summary>
        ''' Get the Parent Modelview
        ''' </summary>
        Public ReadOnly Property ModelView() As ModelView
            Get
                Return m_modelView
            End Get
        End Property 'ModelView

        ''' <summary>
        ''' get the number of group Mappings
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                ' Count comes from m_List only and relies on the dictionary holding the same
                ' entries.
                Return m_List.Count
            End Get
        End Property 'Count

#End Region 'properties

#Region "methods"
        '==============================================================================

        ''' <summary>
        ''' sets minimal memory consumption for the list of group Mappings
        ''' </summary>
        Public Sub TrimExcess()
            ' Only the list is trimmed. The dictionary keeps its capacity.
            m_List.TrimExcess()
        End Sub 'TrimExcess

        ''' <summary>
        ''' Adds a group
        ''' </summary>
        ''' <param name="item">The Group</param>
        ''' <returns>the corresponding Group Mapping.</returns>
        Public Function Add(ByVal item As RowGroupBase) As RowViewGroup
            Dim group As RowViewGroup = Nothing

            ' A disposed group is rejected before any lookup, so it can never gain a new mapping.
            If item.IsDisposed Then
                Throw New ArgumentException($"Parameter '{NameOf(item)}' must not be disposed.")
            End If
            ' A duplicate key returns the existing mapping. The view is not notified a second
            ' time.
            If m_DicPerGroupKey.TryGetValue(item.KeyValue, group) Then
                Return group
            End If
            group = New RowViewGroup(item, Me)
            ' Both stores are updated before the view is told, so a lookup made while OnGroupAdded
            ' runs already finds the group.
            m_List.Add(group)
            m_DicPerGroupKey.Add(group.KeyValue, group)

            m_modelView.OnGroupAdded(group)

            Return group
        End Function 'Add
        '------------------------------------------------------------------------------
#Region "remove"
        ''' <summary>
        ''' Remove a group by group reference
        ''' </summary>
        ''' <param name="item">The group (or the corresponding group mapping</param>
        ''' <returns>True, if group is found and removed; False, if group is new to this collection.</returns>
        Public Function Remove(ByVal item As RowGroupBase) As Boolean
            ' Unlike Add and the lookups, this overload does not check IsDisposed. It goes
            ' straight to the key.
            Return Me.Remove(item.Key)
        End Function 'Remove
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Remove a group mapping by reference
        ''' </summary>
        ''' <param name="item">The group  by its corresponding group mapping</param>
        ''' <returns>True, if group mapping is found and removed; False the group mapping is not found.</returns>
        Public Function Remove(ByVal item As RowViewGroup) As Boolean
            Return Me.Remove(item.Key)
        End Function 'Remove
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Remove group mapping by key
        ''' </summary>
        ''' <param name="key">The GroupKey</param>
        ''' <returns>True, if group mapping is found and removed; False the group mapping is not found.</returns>
        Public Function Remove(ByVal key As GroupKey) As Boolean
            Dim groupMap As RowViewGroup = Nothing
            ' An unknown key returns False and changes nothing.
            Dim groupMapFound As Boolean = m_DicPerGroupKey.TryGetValue(key.Value, groupMap)
            If Not groupMapFound Then
                Return False
            End If
            ' True is returned once the mapping is found and disposed. This method does not take
            ' the entry out of m_List or m_DicPerGroupKey itself. In this class that happens only
            ' in OnGroupModelRemoved or Dispose.
            groupMap.Dispose()

            Return True

        End Function 'Remove
        '------------------------------------------------------------------------------
#End Region 'remove

        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Removes all group Mappings from this collection.
        ''' </summary>
        Public Sub Clear()
            Dim tmpActiveGroupMap As RowViewGroup
            ' The loop walks m_List with its own enumerator, so m_List must not change while the
            ' loop runs. A List(Of T) enumerator throws InvalidOperationException on MoveNext
            ' after a change.
            Using en As System.Collections.Generic.List(Of RowViewGroup).Enumerator = Me.m_List.GetEnumerator
                Do While en.MoveNext
                    tmpActiveGroupMap = en.Current
                    tmpActiveGroupMap.OnCollectionCleared()
                Loop
            End Using
            ' The view is told only after every group has been notified.
            m_modelView.OnGroupsCleared()
        End Sub 'Clear

        '------------------------------------------------------------------------------
#Region "contains"
        ''' <summary>
        ''' Get the Group Mapping by group.
        ''' </summary>
        ''' <param name="group">The group of the group Mapping</param> 
        ''' <returns>the corresponding group Mapping</returns> 
        Default Public ReadOnly Property Item(ByVal group As RowGroupBase) As RowViewGroup
            Get
                ' Disposed groups throw here, while the GroupKey and key value overloads do not
                ' check anything.
                If group.IsDisposed Then
                    Throw New ArgumentException($"Parameter '{NameOf(group)}' must not be disposed.")
                End If
                Return Me(group.KeyValue)
            End Get

        End Property 'Item
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Get the Group Mapping by GroupKey.
        ''' </summary>
        ''' <param name="key">The GroupKey of the Group Mapping</param> 
        ''' <returns>the corresponding Group Mapping</returns> 
        Default Public ReadOnly Property Item(ByVal key As GroupKey) As RowViewGroup
            Get
                Return Me(key.Value)
            End Get
        End Property 'Item
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Get the Group Mapping by group key value.
        ''' </summary>
        ''' <param name="groupKeyValue">The group key value</param> 
        ''' <returns>the corresponding Group Mapping or Nothing, if the key is not found.</returns> 
        Default Friend ReadOnly Property Item(ByVal groupKeyValue As Int32) As RowViewGroup
            Get
                Dim group As RowViewGroup
                group = Nothing
                ' A missing key gives Nothing rather than the KeyNotFoundException a plain
                ' dictionary indexer would throw.
                If Not m_DicPerGroupKey.TryGetValue(groupKeyValue, group) Then
                    Return Nothing
                Else
                    Return group
                End If
            End Get
        End Property 'Item

        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Check whether the collection contains a Group Mapping for the passed group.
        ''' </summary>
        ''' <param name="group">The group</param>
        ''' <returns>True, if the collection contains the group Mapping; otherwise, false.</returns>
        Public ReadOnly Property Contains(ByVal group As RowGroupBase) As Boolean
            Get
                ' Like the indexer, this overload throws for a disposed argument instead of
                ' returning False.
                If group.IsDisposed Then
                    Throw New ArgumentException($"Parameter '{NameOf(group)}' must not be disposed.")
                End If
                Return Me.Contains(group.KeyValue)
            End Get
        End Property 'Contains
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Check whether the collection contains a Group Mapping for the passed group Mapping.
        ''' </summary>
        ''' <param name="groupView">The group Mapping</param>
        ''' <returns>True, if the collection contains the group Mapping; otherwise, false.</returns>
        Public ReadOnly Property Contains(ByVal groupView As RowViewGroup) As Boolean
            Get
                ' The mapping is checked by its key value, not by reference. Any mapping with the
                ' same key counts as contained.
                If groupView.IsDisposed Then
                    Throw New ArgumentException($"Parameter '{NameOf(groupView)}' must not be disposed.")
                End If
                Return Me.Contains(groupView.KeyValue)
            End Get
        End Property 'Contains
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Check whether the collection contains a Group Mapping for the passed group.
        ''' </summary>
        ''' <param name="key">The GroupKey</param>
        ''' <returns>True, if the collection contains the group Mapping; otherwise, false.</returns>
        Public ReadOnly Property Contains(ByVal key As GroupKey) As Boolean
            Get
                Return Me.Contains(key.Value)
            End Get
        End Property 'Contains
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Check whether the collection contains a Group Mapping for the Groupkeyvalue.
        ''' </summary>
        ''' <param name="groupKeyValue">The groupkeyvalue (integer)</param>
        ''' <returns>True, if the collection contains the group Mapping; otherwise, false.</returns>
        Friend ReadOnly Property Contains(ByVal groupKeyValue As Int32) As Boolean
            Get
                Return m_DicPerGroupKey.ContainsKey(groupKeyValue)
            End Get
        End Property 'Contains
#End Region 'contains

#Region "Group queries"
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' TryGetGroup. 
        ''' </summary>
        ''' <param name="rowGroup">rowGroup.</param>
        ''' <param name="group">The target RowViewGroup</param>
        Public Function TryGetGroup(ByVal rowGroup As RowGroupBase, ByRef group As RowViewGroup) As Boolean
            ' A disposed group throws instead of returning False.
            If rowGroup.IsDisposed Then
                Throw New ArgumentException($"Parameter '{NameOf(rowGroup)}' must not be disposed.")
            End If
            Return Me.TryGetGroup(rowGroup.KeyValue, group)
        End Function 'TryGetGroup
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' TryGetGroup. 
        ''' </summary>
        ''' <param name="key">The GroupKey.</param>
        ''' <param name="group">The target RowViewGroup</param>
        ''' <returns>True, if the corresponding group mapping was found; otherwise, false.</returns>
        Public Function TryGetGroup(ByVal key As GroupKey, ByRef group As RowViewGroup) As Boolean
            Return Me.TryGetGroup(key.Value, group)
        End Function 'TryGetGroup
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' TryGetGroup. 
        ''' </summary>
        ''' <param name="groupKeyValue">The group key value.</param>
        ''' <param name="groupView">The target RowViewGroup</param>
        ''' <returns>True, if the corresponding group view was found; otherwise, false.</returns>
        Friend Function TryGetGroup(ByVal groupKeyValue As Int32, ByRef groupView As RowViewGroup) As Boolean
            ' When the key is missing, groupView is set to Nothing and False is returned.
            Return m_DicPerGroupKey.TryGetValue(groupKeyValue, groupView)
        End Function 'TryGetGroup
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all groups belonging to a classification
        ''' </summary>
        ''' <param name="item">the classification</param>
        ''' <returns>the matching groups</returns> 
        Public Function GetGroupsByClassification(ByVal item As ClassificationBase) As RowViewGroupCollection
            Dim list As RowViewGroupCollection = New RowViewGroupCollection
            For Each groupView As RowViewGroup In m_List
                ' Groups without a classification never match. The comparison is by reference, so
                ' an equal but different classification object does not match either.
                If groupView.ModelGroup.HasClassification Then
                    If groupView.ModelGroup.Classification Is item Then
                        list.Add(groupView)
                    End If
                End If

            Next

            Return list
        End Function 'GetGroupsByClassification
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all groups by name.
        ''' </summary>
        ''' <param name="item">the group name(s)</param>
        ''' <returns>the matching groups</returns> 
        Public Function GetGroupsByName(ByVal item As String) As RowViewGroupCollection
            Dim comparison As StringComparison = StringComparison.OrdinalIgnoreCase

            Dim list As RowViewGroupCollection
            list = New RowViewGroupCollection

            ' A Nothing, empty or whitespace-only name returns an empty collection, not every
            ' group.
            If String.IsNullOrWhiteSpace(item) Then Return list

            ' Only the search term is trimmed, not the group names. For example, " Walls " matches
            ' a group named "walls", but not one named "walls ".
            item = item.Trim

            ' Enumerating Me walks m_List, so groups come back in the order they were added.
            For Each groupView As RowViewGroup In Me

                If groupView.Name.Equals(item, comparison) Then list.Add(groupView)
            Next 'groupView

            Return list
        End Function 'getgroupsByName
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all groups by name and by Classification
        ''' </summary>
        ''' <param name="classification">the classification</param>
        ''' <param name="name">the group name(s)</param>
        ''' <returns>the matching groups</returns> 
        Public Function GetGroupsByClassificationAndName(ByVal classification As ClassificationBase, ByVal name As String) As RowViewGroupCollection
            ' Only groups whose classification is exactly the given one are accepted.
            Return Me.GetGroupsByClassificationAndName(classification, name, False)
        End Function
        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all groups by name and by Classification
        ''' </summary>
        ''' <param name="classification">the classification</param>
        ''' <param name="name">the group name(s)</param>
        ''' <param name="acceptChildClassifications">if true, child classifications are accepted.</param>
        ''' <returns>the matching groups</returns> 
        Public Function GetGroupsByClassificationAndName(ByVal classification As ClassificationBase, ByVal name As String, ByVal acceptChildClassifications As Boolean) As RowViewGroupCollection
            Dim comparison As StringComparison = StringComparison.OrdinalIgnoreCase

            Dim list As RowViewGroupCollection
            list = New RowViewGroupCollection

            '<Check Parameter>
            If String.IsNullOrWhiteSpace(name) Then Return list

            ' Same trimming rule as GetGroupsByName: the search term is trimmed, the stored names
            ' are not.
            name = name.Trim
            '</Check Parameter>

            For Each groupView As RowViewGroup In m_List
                '<CheckConditions>
                'look up the classification
                Dim classificationMatch As Boolean = False
                If groupView.ModelGroup.HasClassification Then
                    ' AndAlso binds tighter than OrElse, so this reads as (same classification)
                    ' OrElse (acceptChildClassifications AndAlso descendant). IsDescendantOf is
                    ' evaluated only when child classifications are accepted and the
                    ' classification is not the same object.
                    If (groupView.ModelGroup.Classification Is classification) OrElse acceptChildClassifications AndAlso groupView.ModelGroup.Classification.IsDescendantOf(classification) Then
                        classificationMatch = True
                    End If
                End If

                'then check for the sought name
                If classificationMatch AndAlso groupView.Name.Equals(name, comparison) Then
                    list.Add(groupView)
                End If
                '</CheckConditions>
            Next

            Return list
        End Function 'GetGroupsByClassificationAndName
#End Region 'queries

#Region "Inherited Interface Implementation"
        '------------------------------------------------------------------------------
        Friend Sub OnGroupModelRemoved(ByVal item As RowViewGroup)
            ' The filter state is read while the group is still in the collection, and that value
            ' is handed on after removal.
            Dim filteredIn As Boolean = m_modelView.GroupIsFilteredIn(item.Key)
            ' The list and dictionary entries are removed together, so Count and the key lookups
            ' stay consistent.
            Call m_List.Remove(item)
            m_DicPerGroupKey.Remove(item.Key.Value)
            ' The view is told last, once the group is no longer found by this collection.
            m_modelView.FilterGroupsOutOfScope(item.Key, filteredIn)
        End Sub 'OnGroupModelRemoved
        '------------------------------------------------------------------------------
        Public Function GetEnumerator() As Global.System.Collections.Generic.IEnumerator(Of RowViewGroup) Implements Global.System.Collections.Generic.IEnumerable(Of RowViewGroup).GetEnumerator
            ' This returns the list's own enumerator. Adding or removing a group during a For Each
            ' over this collection makes the next MoveNext throw.
            Return m_List.GetEnumerator
        End Function ' IEnumerable(Of RowViewGroup).GetEnumerator
        '------------------------------------------------------------------------------
        Public Function GetEnumerator1() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            ' The non-generic enumerator delegates to the generic one, so both walk m_List in the
            ' same order.
            Return GetEnumerator()
        End Function 'IEnumerable.GetEnumerator
#End Region 'Inherited Interface Implementation

#Region "IDisposable Support"
        '------------------------------------------------------------------------------
        ''' Clear all property values that maybe are consuming memory.
        Friend Sub Dispose()
            ' The flag makes a second call do nothing.
            If Me.IsDisposed = False Then
                ' Unlike Clear, the entries are dropped here and the view is not told through
                ' OnGroupsCleared.
                m_DicPerGroupKey.Clear()
                m_DicPerGroupKey = Nothing
                Dim group As RowViewGroup
                Using en As System.Collections.Generic.List(Of RowViewGroup).Enumerator = Me.m_List.GetEnumerator
                    Do While en.MoveNext
                        group = en.Current
                        ' Each group is notified before m_List is cleared, because the loop walks
                        ' m_List itself.
                        group.OnCollectionCleared()
                    Loop
                End Using
                m_List.Clear()
                Me.m_List = Nothing
                m_modelView = Nothing
                ' The flag is set only after all references are released. Any member that touches
                ' m_List, m_DicPerGroupKey or m_modelView after this point finds Nothing.
                Me.m_IsDisposed = True
            End If
        End Sub 'Dispose
        '------------------------------------------------------------------------------
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                IsDisposed = Me.m_IsDisposed
            End Get
        End Property 'IsDisposed
#End Region 'IDisposable Support

#End Region 'methods

#Region "private"

        Private Sub DisposedCheck()
            ' This throws ObjectDisposedException with the full type name once Dispose has run.
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If

        End Sub
#End Region 'private
    End Class 'ModelViewInScopeGroupCollection
End Namespace
