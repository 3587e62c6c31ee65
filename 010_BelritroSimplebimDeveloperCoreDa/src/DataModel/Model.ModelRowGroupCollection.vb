Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

	''' <summary>
	''' Holds every row group of one model, indexed by instance id and, as a second index, by
	''' classification key. Groups with no classification are filed under ClassificationKey(0),
	''' which is also the key GetUnclassifiedGroups reads. Both indexes must be updated together
	''' when groups are registered or unregistered.
	''' </summary>
	Public Class ModelRowGroupCollection
		Implements IEnumerable(Of RowGroupBase)
#Region "private declarations"

		'the parent model
		Private _Model As Model

		'the internal cache of row group by their unique index
		Private _InternalDictionary As Dictionary(Of Integer, RowGroupBase)

		'the internal cache of row group by classification
		Private _GroupsByClassification As Dictionary(Of ClassificationKey, RowGroupCollection)

#End Region

#Region "constructors"

		''' <summary>
		''' Creates a new instance of the ModelRowGroupCollection class based on the given model.
		''' </summary>
		''' <param name="parent">The model object of which this is the row group collection.</param>
		Friend Sub New(ByVal parent As Model)
			' The dictionaries are created before the model is set. Clear reuses Initialize to
			' swap in fresh dictionaries.
			Me.Initialize()

			_Model = parent
		End Sub

		Private Sub Initialize()
			_InternalDictionary = New Dictionary(Of Integer, RowGroupBase)()
			_GroupsByClassification = New Dictionary(Of ClassificationKey, RowGroupCollection)()
		End Sub
#End Region

#Region "internal rowgroup event handling"

		''' <summary>
		''' Moves a group between classification buckets after its classification changes. The old
		''' bucket is left in place even when it becomes empty. Only InternalUnregisterRowGroup
		''' drops empty buckets.
		''' </summary>
		Friend Sub InternalClassificationReassigned(e As RowGroupClassificationChangedEventArgs)
			'remove Group from internal cache of old classification
			If e.OldClassification IsNot Nothing Then
				Dim groups As RowGroupCollection = Nothing
				If Me._GroupsByClassification.TryGetValue(e.OldClassification.Key, groups) Then
					groups.Remove(e.Group)
				End If
			End If

			'Add group to internal cache of new classification
			If e.Group.HasClassification Then
				Dim groups As RowGroupCollection = Nothing
				' The bucket for the new classification is created the first time a group with
				' that key arrives.
				If Not Me._GroupsByClassification.TryGetValue(e.Group.Classification.Key, groups) Then
					groups = New RowGroupCollection()
					Me._GroupsByClassification.Add(e.Group.Classification.Key, groups)
				End If

				groups.Add(e.Group)
			End If
		End Sub

#End Region

#Region "properties"
		''' <summary>
		''' Gets the parent model of this collection.
		''' </summary>
		''' <returns>The parent model.</returns>
		''' <remarks></remarks>
		Friend ReadOnly Property Model() As Model
			Get
				Return _Model
			End Get
		End Property
#End Region

#Region "replacing rowgroups"

		''' <summary>
		''' The new group copies the old group's state first. The old group is then removed without
		''' raising its own removal event, so only the replaced event is raised. Throws if the old
		''' group is not connected or the new one already is.
		''' </summary>
		Public Function Replace(ByVal oldGroup As RowGroupBase, ByVal newGroup As RowGroupBase) As Boolean
			'checks
			If Not oldGroup.IsConnected Then
				Throw New ArgumentException("The module does not have the specified row group.")
			End If

			If newGroup.IsConnected Then
				Throw New ArgumentException("The new group already exists in the model.")
			End If

			' This must run before oldGroup.Remove, while the old group still holds its state.
			newGroup.PrepareReplace(oldGroup)

			oldGroup.Dispose(False)
			Me.InternalRegisterRowGroup(newGroup)

			'raising an event
			_Model.OnRowGroupReplaced(New RowGroupReplacedEventArgs(newGroup))
		End Function

#End Region

#Region "Adding, removing, clearing and disposing"

		Public Function Add(ByVal name As String, ByVal groupType As RowGroupType) As RowGroupBase
			Return Me.Add(name, groupType, Nothing)
		End Function

		''' <summary>
		''' Builds a group of the requested type, registers it in both indexes and raises the added
		''' event. A null classification files the group under the unclassified key. Ungrouped
		''' groups are not given the model.
		''' </summary>
		Public Function Add(ByVal name As String, ByVal groupType As RowGroupType, ByVal classification As ClassificationBase) As RowGroupBase
			'creating group
			Dim g As RowGroupBase

			Select Case groupType
				Case RowGroupType.RuleBased
					g = New RuleBasedRowGroup(Me, name, classification, _Model)
				Case RowGroupType.Manual
					g = New ManualRowGroup(Me, name, classification, _Model)
				Case RowGroupType.Container
					g = New ContainerRowGroup(Me, name, classification, _Model)
				Case RowGroupType.Ungrouped
					g = New UngroupedRowGroup(Me, name, classification)
				Case Else
			End Select

			'registering group
			Me.InternalRegisterRowGroup(g)

			'raising event
			Me._Model.OnRowGroupAdded(New RowGroupAddedEventArgs(g))

			Return g
		End Function

		''' <summary>
		''' Throws if the item is already connected; otherwise the item is linked to this collection
		''' before it is registered.
		''' </summary>
		Public Function Add(ByVal item As RowGroupBase) As Boolean
			If item.IsConnected Then
				Throw New ArgumentException("Can not add a Row Group that has no connection to any rows.")
			End If

			'linking to parent
			item.RegisterWithinModel(Me)

			'registering group
			Me.InternalRegisterRowGroup(item)

			'raising event
			Me._Model.OnRowGroupAdded(New RowGroupAddedEventArgs(item))
		End Function


		''' <summary>
		''' Dictionary.Add throws if another group already holds the same instance id, so
		''' registering a group twice fails here. In the classification bucket the Contains check
		''' keeps each group from being listed twice.
		''' </summary>
		Friend Sub InternalRegisterRowGroup(ByVal _rowGroup As RowGroupBase)
			'registering to index lists
			Me._InternalDictionary.Add(_rowGroup.Key.Value, _rowGroup)

			'registering to classification lists
			Dim _classificationKey As ClassificationKey
			If _rowGroup.Classification IsNot Nothing Then
				_classificationKey = _rowGroup.Classification.Key
			Else
				' Unclassified groups share this key, and GetUnclassifiedGroups reads the same
				' key.
				_classificationKey = New ClassificationKey(0)
			End If
			Dim rowGroups As RowGroupCollection = Nothing
			If Not Me._GroupsByClassification.TryGetValue(_classificationKey, rowGroups) Then
				rowGroups = New RowGroupCollection()

				Me._GroupsByClassification.Add(_classificationKey, rowGroups)
			End If
			If Not rowGroups.Contains(_rowGroup) Then
				rowGroups.Add(_rowGroup)
			End If

			'linking to parenct
			If _rowGroup.HasParentGroup Then
				' A group that has a parent is handed to that parent only after it has been
				' indexed here.
				_rowGroup.ParentGroup.AddChildGroupInternal(_rowGroup)
			End If
		End Sub

		''' <summary>
		''' Returns False and does nothing when no group has this key. Otherwise the group is
		''' disposed and True is returned.
		''' </summary>
		Public Function Remove(ByVal key As GroupKey) As Boolean
			Dim group As RowGroupBase = Nothing

			If Me._InternalDictionary.TryGetValue(key.Value, group) Then
				group.Dispose()

				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Item throws KeyNotFoundException if the group's classification has no bucket. The bucket
		''' is removed once its last group leaves.
		''' </summary>
		Friend Sub InternalUnregisterRowGroup(ByVal rowGroup As RowGroupBase)
			'unlinking from classification list:
			If rowGroup.HasClassification Then
				Me._GroupsByClassification.Item(rowGroup.Classification.Key).Remove(rowGroup)

				'remove links
				If Me._GroupsByClassification.Item(rowGroup.Classification.Key).Count = 0 Then
					Me._GroupsByClassification.Remove(rowGroup.Classification.Key)
				End If
			End If

			'unlinking groupingproperty adjacency lists
			Me._InternalDictionary.Remove(rowGroup.Key.Value)
		End Sub

		''' <summary>
		''' Each group is disposed while the old dictionary is enumerated. The indexes are then
		''' replaced in one step rather than emptied entry by entry.
		''' </summary>
		Public Sub Clear()
			'clearing groups
			For Each group As KeyValuePair(Of Integer, RowGroupBase) In Me._InternalDictionary
				group.Value.DisposeWithoutNotification()
			Next

			'clearing map
			Me.Initialize()
		End Sub

#End Region

#Region "properties"

		''' <summary>
		''' Gets specific rowgroups from this collection based on the given group key.
		''' </summary>
		''' <param name="key">The key of the rowgroup to be retrieved.</param>
		''' <value>Gets the rowgroup with the specified key.</value>
		''' <returns>The rowgroup with the specified key.</returns>
		''' <remarks>
		'''    <para>If a rowgroup with the specified key doesn't exist in the collection then an exception is thrown.</para>
		'''    <para>The getting of the rowgroup based on its key is very fast.</para>
		''' </remarks>
		Default Public ReadOnly Property Item(ByVal key As GroupKey) As RowGroupBase
			Get
				' Throws KeyNotFoundException when the key is absent. Use TryGetGroup to avoid
				' that.
				Return Me._InternalDictionary.Item(key.Value)
			End Get
		End Property

		''' <summary>
		''' Gets specific rowgroups from this collection based on the given index value
		''' </summary>
		''' <param name="keyValue">The index of the rowgroup to be retrieved.</param>
		''' <value>Gets the rowgroup with the specified index.</value>
		''' <returns>The rowgroup with the specified index.</returns>
		''' <remarks>
		'''    <para>The index of a greoup does not correspond with the position in the collection. As the collection is unordered it has no index perse.</para>
		'''    <para>This property is intended for several internal purposes and should not be used in any application.</para>
		'''    <para>If a rowgroup with the specified index doesn't exist in the collection then an exception is thrown.</para>
		'''    <para>The getting of the rowgroup based on its index is very fast.</para>
		''' </remarks>
		Friend ReadOnly Property ItemByIndex(keyValue As Integer) As RowGroupBase
			Get
				Return Me._InternalDictionary.Item(keyValue)
			End Get
		End Property

		Public ReadOnly Property Count() As Integer
			Get
				Return _InternalDictionary.Count
			End Get
		End Property

		Public Function Contains(ByVal key As GroupKey) As Boolean
			Return _InternalDictionary.ContainsKey(key.Value)
		End Function

#End Region

#Region "group querying"

		''' <summary>
		''' Retrieves the Rowgroup referred to by its Guid
		''' </summary>
		''' <param name="guid">The Guid</param>
		''' <param name="group">The referred group</param>
		''' <returns>True when the rowgroup has been found and thus fetched</returns>
		''' <remarks></remarks>
		Public Function TryGetGroup(guid As Guid, ByRef group As RowGroupBase) As Boolean
			' This search visits groups one by one, so its cost grows with the number of groups.
			' The lookups by key use the dictionary directly.
			For Each grp In Me
				If grp.Guid.Equals(guid) Then
					group = grp
					Return True
				End If
			Next

			Return False
		End Function

		Public Function TryGetGroup(ByVal key As GroupKey, ByRef group As RowGroupBase) As Boolean
			Return Me._InternalDictionary.TryGetValue(key.Value, group)
		End Function
		Friend Function TryGetGroup(ByVal key As Integer, ByRef group As RowGroupBase) As Boolean
			Return Me._InternalDictionary.TryGetValue(key, group)
		End Function

		'TryGetGroups of all groups that are defined in the model for this row SHALL NOT EXIST
		'Groups that are defined in the model are accessible per classification with obsolete methods only.

		Public Function TryGetGroups(ByVal key As RowKey, ByVal localOnly As Boolean, ByRef groups As RowGroupCollection) As Boolean
			Dim found As Boolean
			Dim groupsfound As RowGroupCollection

			groupsfound = New RowGroupCollection()

			For Each group As RowGroupBase In Me
				If localOnly Then
					'return exclusively local group(s) that contain the specified row
					If group.LocalRows.Contains(key) Then
						groupsfound.Add(group)
					End If
				ElseIf group.Rows.Contains(key) Then
					'return inherited local group(s) that contain the specified row
					groupsfound.Add(group)
				End If
			Next

			If groupsfound.Count = 0 Then
				found = False
			Else
				groups = groupsfound

				found = True
			End If

			Return found
		End Function
		Public Function TryGetClassifiedGroups(ByVal key As RowKey, ByVal localOnly As Boolean, ByVal classification As String, ByVal includeChildClassifications As Boolean, ByRef groups As RowGroupCollection) As Boolean
			Return TryGetClassifiedGroups(key, localOnly, classification, New List(Of String)(), includeChildClassifications, groups)
		End Function
		''' <summary>
		''' Returns False if the classification name, or any name in the block list, is not found in
		''' the cube. A single unknown blocked name is enough to make the whole lookup fail.
		''' </summary>
		Public Function TryGetClassifiedGroups(ByVal key As RowKey, ByVal localOnly As Boolean, ByVal classification As String, classificationBlockList As List(Of String), ByVal includeChildClassifications As Boolean, ByRef groups As RowGroupCollection) As Boolean
			Dim classificationObject As ClassificationBase = Nothing

			If Not _Model.Cube.Classifications.TryGetValue(classification, classificationObject) Then
				Return False
			End If

			Dim classificationBlockListObjects As New List(Of ClassificationBase)
			Dim blockedclassification As ClassificationBase = Nothing

			For Each bc As String In classificationBlockList
				If Not _Model.Cube.Classifications.TryGetValue(bc, blockedclassification) Then
					Return False
				End If

				classificationBlockListObjects.Add(blockedclassification)
			Next

			Return TryGetClassifiedGroups(key, localOnly, classificationObject, classificationBlockListObjects, includeChildClassifications, groups)
		End Function
		Public Function TryGetClassifiedGroups(ByVal key As RowKey, ByVal localOnly As Boolean, ByVal classification As ClassificationBase, ByVal includeChildClassifications As Boolean, ByRef groups As RowGroupCollection) As Boolean
			Return TryGetClassifiedGroups(key, localOnly, classification, New List(Of ClassificationBase), includeChildClassifications, groups)
		End Function
		''' <summary>
		''' The block list only filters descendant matches. A group whose classification is exactly
		''' the requested one is always kept. Example: with child classifications included and B
		''' blocked, a group under B or under a descendant of B is skipped, but a group classified
		''' exactly as the requested classification is still returned.
		''' </summary>
		Public Function TryGetClassifiedGroups(ByVal key As RowKey, ByVal localOnly As Boolean, ByVal classification As ClassificationBase, classificationBlockList As List(Of ClassificationBase), ByVal includeChildClassifications As Boolean, ByRef groups As RowGroupCollection) As Boolean
			Dim groupsfound As New RowGroupCollection()

			For Each group As RowGroupBase In Me
				Dim found As Boolean = False

				'find matching groups
				If group.HasClassification Then
					If group.Classification Is classification Then
						found = True
					ElseIf includeChildClassifications AndAlso group.Classification.IsDescendantOf(classification) Then
						'not include if a blocking classification is found in between
						Dim abort As Boolean = False
						For Each bl As ClassificationBase In classificationBlockList
							If group.Classification Is bl OrElse group.Classification.IsDescendantOf(bl) Then
								abort = True
								Exit For
							End If
						Next
						If Not abort Then
							found = True
						End If
					End If
				End If

				'add group if found
				If found Then
					If localOnly Then
						'return (join of) local collection(s)
						If group.LocalRows.Contains(key) Then
							groupsfound.Add(group)
						End If
					Else
						'return (join of) global collection(s)
						If group.Rows.Contains(key) Then
							groupsfound.Add(group)
						End If
					End If
				End If
			Next

			' groups is assigned only on success, so on failure the caller keeps whatever value it
			' passed in.
			If groupsfound.Count = 0 Then
				Return False
			Else
				groups = groupsfound

				Return True
			End If
		End Function

		''' <summary>
		''' This finds unclassified groups by checking HasClassification on each group, not by
		''' reading the key 0 bucket.
		''' </summary>
		Public Function TryGetUnclassifiedGroups(ByVal key As RowKey, ByVal localOnly As Boolean, ByRef groups As RowGroupCollection) As Boolean
			Dim found As Boolean
			Dim groupsfound As RowGroupCollection

			groupsfound = New RowGroupCollection()
			found = False

			For Each group As RowGroupBase In Me
				'is classified
				If group.HasClassification Then
					Continue For
				End If

				'add group
				If localOnly Then
					'return exclusively local group(s) that contain the specified row
					If group.LocalRows.Contains(key) Then
						groupsfound.Add(group)
					End If
				Else
					'return inherited local group(s) that contain the specified row
					If group.Rows.Contains(key) Then
						groupsfound.Add(group)
					End If
				End If
			Next

			If groupsfound.Count <> 0 Then
				groups = groupsfound
				found = True
			End If

			Return found
		End Function


		''' <summary>
		''' Gets the root groups of this collection.
		''' </summary>
		''' <returns>A read-only collection that contains the root groups of the primary collection.</returns>
		Public Function RootGroups() As RowGroupReadOnlyCollection
			' A root group is any group without a parent group, regardless of its classification.
			Dim col As New RowGroupCollection()

			For Each rowGroup As RowGroupBase In Me
				If Not rowGroup.HasParentGroup Then
					col.Add(rowGroup)
				End If
			Next

			Return col.AsReadOnly
		End Function

#Region "linq like methods"
		Public Function GetGroupsByClassification(ByVal item As ClassificationBase) As RowGroupReadOnlyCollection
			Return GetGroupsByClassification(item, False)
		End Function
		''' <summary>
		''' Throws on a null classification. A classification with no groups yields an empty
		''' collection. Child groups are gathered into a separate collection so the cached bucket is
		''' never changed.
		''' </summary>
		Public Function GetGroupsByClassification(ByVal item As ClassificationBase, ByVal includeChildClassifications As Boolean) As RowGroupReadOnlyCollection
			Dim groups As RowGroupCollection = Nothing

			If item IsNot Nothing Then
				If Not _GroupsByClassification.TryGetValue(item.Key, groups) Then
					groups = New RowGroupCollection()
				End If

				If includeChildClassifications Then
					'add extra relevant rowgroups of children recursively, into a separate collection so the cache stays intact
					Dim merged As New RowGroupCollection()
					merged.Merge(groups)
					Me.AddChildClassifiedGroups(item, merged)
					groups = merged
				End If
			Else
				Throw New ArgumentNullException("item", "The 'item' may not be a null reference value")
			End If

			Return groups.AsReadOnly()
		End Function
		''' <summary>
		''' Walks the whole subtree depth-first, covering grandchildren and below, and merges each
		''' child's bucket in as it is reached.
		''' </summary>
		Private Sub AddChildClassifiedGroups(ByVal classification As ClassificationBase, ByVal groups As RowGroupCollection)
			'recursively adding children
			Dim childgroups As RowGroupCollection = Nothing
			For Each ccl As ClassificationBase In classification.Children
				If _GroupsByClassification.TryGetValue(ccl.Key, childgroups) Then
					groups.Merge(childgroups)
				End If

				Me.AddChildClassifiedGroups(ccl, groups)
			Next
		End Sub


		Public Function GetGroupsByName(ByVal item As String) As RowGroupReadOnlyCollection
			' The short form defaults to the Match operator, while the classification-and-name
			' short form defaults to Equal.
			Return GetGroupsByName(item, StringOperator.Match, False)
		End Function
		''' <summary>
		''' A null name throws, a blank or whitespace name returns an empty result, and any other
		''' name is trimmed before matching.
		''' </summary>
		Public Function GetGroupsByName(ByVal name As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean) As RowGroupReadOnlyCollection
			If name Is Nothing Then
				Throw New ArgumentNullException("item", "The 'item' may not be a null reference value")
			End If

			Dim groups As New RowGroupCollection()

			If String.IsNullOrWhiteSpace(name) Then
				Return groups.AsReadOnly
			End If

			name = name.Trim()

			For Each rowGroup As RowGroupBase In Me
				'filter on name
				If Engine.ResolveStringMatch(rowGroup.Name, [operator], caseSensitive, name) Then
					groups.Add(rowGroup)
				End If
			Next

			Return groups.AsReadOnly
		End Function

		Public Function GetGroupsByClassificationAndName(ByVal item As ClassificationBase, ByVal name As String) As RowGroupReadOnlyCollection
			Return GetGroupsByClassificationAndName(item, name, StringOperator.Equal, False)
		End Function
		<Obsolete("This method is obsolete, use the override with the operator parameter instead and use Equal or StartsWith as the operator and set CaseSensitive to False")>
		Public Function GetGroupsByClassificationAndName(ByVal item As ClassificationBase, ByVal name As String, ByVal useStartsWithLogic As Boolean) As RowGroupReadOnlyCollection
			If useStartsWithLogic Then
				Return GetGroupsByClassificationAndName(item, name, StringOperator.StartsWith, False)
			Else
				Return GetGroupsByClassificationAndName(item, name, StringOperator.Equal, False)
			End If
		End Function
		Public Function GetGroupsByClassificationAndName(ByVal item As ClassificationBase, ByVal name As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean) As RowGroupReadOnlyCollection
			If item Is Nothing Then
				Throw New ArgumentNullException("item", "The 'item' may not be a null reference value")
			End If

			Dim groups As New RowGroupCollection()

			If String.IsNullOrWhiteSpace(name) Then
				Return groups.AsReadOnly
			End If

			name = name.Trim()

			'filter on classification
			Dim validSubset As RowGroupReadOnlyCollection
			' Only groups classified exactly as the item are searched, because child
			' classifications are not included here.
			validSubset = GetGroupsByClassification(item)

			'filter on name
			For Each group As RowGroupBase In validSubset
				If Engine.ResolveStringMatch(group.Name, [operator], caseSensitive, name) Then
					groups.Add(group)
				End If
			Next

			Return groups.AsReadOnly
		End Function

		Public Function GetUnclassifiedGroups() As RowGroupReadOnlyCollection
			Dim groups As RowGroupCollection = Nothing
			Dim key As ClassificationKey = New ClassificationKey(0)

			If Not Me._GroupsByClassification.TryGetValue(key, groups) Then
				groups = New RowGroupCollection()
			End If

			Return groups.AsReadOnly()
		End Function

		Public Function GetUnclassifiedGroupsByName(ByVal name As String) As RowGroupReadOnlyCollection
			Return GetUnclassifiedGroupsByName(name, StringOperator.Equal, False)
		End Function
		Public Function GetUnclassifiedGroupsByName(ByVal name As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean) As RowGroupReadOnlyCollection
			Dim groups As New RowGroupCollection()

			If String.IsNullOrWhiteSpace(name) Then
				Return groups.AsReadOnly
			End If

			name = name.Trim()

			'filter on classification
			Dim validSubset As RowGroupReadOnlyCollection
			validSubset = GetUnclassifiedGroups()

			'filter on name
			For Each group As RowGroupBase In validSubset
				If Engine.ResolveStringMatch(group.Name, [operator], caseSensitive, name) Then
					groups.Add(group)
				End If
			Next

			Return groups.AsReadOnly
		End Function
#End Region

#End Region

#Region "disposal"

		''' <summary>
		''' Runs only once. Groups are disposed through Clear before the indexes and the model
		''' reference are released.
		''' </summary>
		Friend Sub Dispose()
			If Not Me.IsDisposed Then
				'clearing
				Me.Clear()
				Me._InternalDictionary = Nothing
				Me._GroupsByClassification = Nothing

				'registering as disposed
				Me._Model = Nothing
				_IsDisposed = True
			End If
		End Sub

		Public ReadOnly Property IsDisposed() As Boolean
			Get
				Return Me._IsDisposed
			End Get
		End Property
		Private _IsDisposed As Boolean

		Private Sub CheckDisposed()
			If Me.IsDisposed Then
				Throw New ObjectDisposedException(Me.GetType().FullName)
			End If
		End Sub

#End Region

#Region "IEnumerable Implementation"

		Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowGroupBase) Implements System.Collections.Generic.IEnumerable(Of RowGroupBase).GetEnumerator
			Return Me._InternalDictionary.Values.GetEnumerator()
		End Function

		Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return Me.GetEnumerator()
		End Function

#End Region

	End Class

End Namespace
