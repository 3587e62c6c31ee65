' Holds a flat list of query items that select model rows by group, table or row, and tracks which
' of these three kinds it contains. Each item goes in through AddQueryItem, which records its kind
' in flags; IsValid, the Has* properties and the allowed-table and group-row lookups read those
' flags before scanning the list. GetNormalizedQuery turns a query of several items into an Or
' branch of single-item queries, while Clone and serialization walk the list in insertion order.
Namespace Query

	''' <summary>
	''' Represents a query for rows. This query object is normally used by a query branch to define different query branches
	''' </summary>
	Partial Public NotInheritable Class ModelRowQuery
		Inherits ModelRowQueryBase

		Private _items As List(Of DataCube.Query.QueryItemBase)
		Private _hasRowQueryItem As Boolean
		Private _hasTableQueryItem As Boolean
		Private _hasGroupQueryItem As Boolean

		Public Sub New(ByVal targetModel As DataCube.DataModel.Model)
			MyBase.New(targetModel)
			_items = New List(Of DataCube.Query.QueryItemBase)
		End Sub

		Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As Serialization.StreamSectionWriter)

			' The item count is written before the items so that a reader knows how many
			' sub-sections follow; Close ends the section only after every item has been appended.
			Dim writer As New Serialization.StreamSectionWriter(58, section)

			writer.WriteInt32(_items.Count)

			For Each item As DataCube.Query.QueryItemBase In _items
				item.AppendToStreamAsSubSection(writer)
			Next

			writer.Close()

		End Sub

		Public Overrides Function GetNormalizedQuery(ByVal model As DataCube.DataModel.Model) As ModelRowQueryBase

			' A query with zero or one item is already in normal form and is returned as is, not
			' copied.
			If _items.Count < 2 Then
				Return Me
			End If

			' Each item becomes its own single-item query under an Or branch. For example, items
			' A, B and C give Or(A, B, C). The item objects are shared with this query, not
			' cloned.
			Dim branch As New ModelRowQueryBranch(QueryBranchLogic.[Or], model)

			For Each item As DataCube.Query.QueryItemBase In _items
				Dim query As New ModelRowQuery(model)
				query.AddQueryItem(item)
				branch.AddQueryItem(query)
			Next

			Return branch

		End Function

		Public Overrides Function GetOptimizedQuery(ByVal model As DataCube.DataModel.Model) As ModelRowQueryBase
			Return Me
		End Function

		Public Overrides Function Clone() As ModelRowQueryBase

			' Items are cloned one by one through AddQueryItem, so the clone's kind flags are
			' rebuilt from its own items.
			Dim clonedQuery As New ModelRowQuery(TargetModel)

			For Each item As DataCube.Query.QueryItemBase In _items
				clonedQuery.AddQueryItem(item.Clone())
			Next

			Return clonedQuery

		End Function

		''' <summary>
		''' Checks if the given queryitem is part of this queyr
		''' </summary>
		''' <param name="queryItem">The query item to be checkes</param>
		''' <returns><value>True</value> if the query item is part of this query</returns>
		Friend Function Contains(ByVal queryItem As DataCube.Query.QueryItemBase) As Boolean
			Return _items.Contains(queryItem)
		End Function

		Friend ReadOnly Property QueryItems As List(Of QueryItemBase)
			Get
				' The internal list is returned directly. Adding through it does not update the
				' kind flags that AddQueryItem maintains.
				Return Me._items
			End Get
		End Property

		Public Sub AddQueryItem(ByVal item As DataCube.Query.QueryItemBase)

			' The item is stored even when it matches none of the three kinds. Such an item does
			' not set a flag and so does not count toward IsValid.
			_items.Add(item)

			If TypeOf item Is GroupQueryItem Then
				_hasGroupQueryItem = True
				Exit Sub
			End If

			If TypeOf item Is TableQueryItem Then
				_hasTableQueryItem = True
				Exit Sub
			End If

			If TypeOf item Is RowQueryItem Then
				_hasRowQueryItem = True
				Exit Sub
			End If

		End Sub


		''' <summary>
		''' Checks if this query is valid, e.g. has query items
		''' </summary>
		''' <value>True if the query has query items, False otherwise</value>
		Public ReadOnly Property IsValid As Boolean
			Get
				' At least one group, table or row item is needed. A list holding only other item
				' types is not valid.
				Return _hasRowQueryItem OrElse _hasTableQueryItem OrElse _hasGroupQueryItem
			End Get
		End Property

		Public ReadOnly Property IsInvalidMessage As String
			Get
				' An empty string means the query is valid. The final fallback is reached only
				' when items exist but none of them is a group, table or row item.
				If Me._items.Count = 0 Then
					Return "The model for the query cannot be determined. Please setup a query with at least one query item."
				ElseIf _hasRowQueryItem Then
					Return String.Empty
				ElseIf _hasTableQueryItem Then
					Return String.Empty
				ElseIf _hasGroupQueryItem Then
					Return String.Empty
				End If
				Return "Error during validation"
			End Get
		End Property

		Private ReadOnly Property AllowedTablesCollection As TableCollection
			Get

				Dim _allTables As New TableCollection

				' When there is no table item, an empty collection is returned without scanning
				' the items.
				If Not Me.HasTableQueryItem Then
					Return _allTables
				End If

				'Get all tables
				For Each queryItem As DataCube.Query.QueryItemBase In _items

					' The three table item kinds are combined as a union. Each table is added
					' once, whatever item or items selected it.
					If TypeOf queryItem Is TableIdentityQueryItem Then

						For Each tab As DataModel.Table In CType(queryItem, TableIdentityQueryItem).Tables(Me.TargetModel)
							If Not _allTables.Contains(tab) Then
								_allTables.Add(tab)
							End If
						Next

					ElseIf TypeOf queryItem Is TableInstanceQueryItem Then
						Dim item As TableInstanceQueryItem = CType(queryItem, TableInstanceQueryItem)
						Dim tab As DataModel.Table = item.Table
						If Not tab Is Nothing Then
							If Not _allTables.Contains(tab) Then
								_allTables.Add(tab)
							End If
						End If

					ElseIf TypeOf queryItem Is DataCube.Query.TableClassificationQueryItem Then
						' A classification item selects every table of TargetModel whose
						' classifications include the item's classification.
						For Each tab As DataModel.Table In TargetModel.Tables
							If Not tab.Classifications.Contains(DirectCast(queryItem, DataCube.Query.TableClassificationQueryItem).Classification) Then
								Continue For
							End If
							If _allTables.Contains(tab) Then
								Continue For
							End If
							_allTables.Add(tab)
						Next
					End If

				Next

				Return _allTables

			End Get
		End Property

		Friend ReadOnly Property MergedAllowedQueryTables As TableCollection
			Get

				Dim _allTables As TableReadOnlyCollection = Me.AllowedTables
				Dim mergedTables As New TableCollection

				For Each fullTable As DataModel.Table In _allTables

					' Tables with no rows are left out of the result.
					If fullTable.Rows.Count <= 0 Then
						Continue For
					End If

					mergedTables.Add(fullTable)
				Next

				Return mergedTables

			End Get
		End Property

		Public Default ReadOnly Property AllowedGroupRows(ByVal model As DataCube.DataModel.Model) As RowReadOnlyCollection
			Get

				Dim _allRows As New RowCollection

				' When there is no group item, the result is an empty read-only collection. Rows
				' from all groups are merged into a single collection.
				If HasGroupQueryItem Then
					For Each queryItem As DataCube.Query.QueryItemBase In _items
						If TypeOf queryItem Is GroupQueryItem Then

							For Each groupBase As DataModel.RowGroupBase In CType(queryItem, GroupQueryItem).Groups(model)
								_allRows.Merge(groupBase.Rows)
							Next

						End If
					Next
				End If

				Return New RowReadOnlyCollection(_allRows)

			End Get
		End Property

		Public ReadOnly Property HasTableQueryItem As Boolean
			Get
				Return _hasTableQueryItem
			End Get
		End Property

		Public ReadOnly Property HasRowQueryItem As Boolean
			Get
				Return _hasRowQueryItem
			End Get
		End Property

		Public ReadOnly Property HasGroupQueryItem As Boolean
			Get
				Return _hasGroupQueryItem
			End Get
		End Property

		Public ReadOnly Property HasOnlyGroupItems As Boolean
			Get
				' This is true only when at least one group item exists and there are no table or
				' row items.
				Return HasGroupQueryItem AndAlso Not HasTableQueryItem AndAlso Not HasRowQueryItem
			End Get
		End Property

		Protected Friend Overrides Sub AddAllowedTables(ByRef tables As TableCollection)
			' The caller's collection is extended in place.
			tables.Merge(Me.AllowedTablesCollection)
		End Sub

		Protected Friend Overrides Sub AppendQueryItems(ByRef items As System.Collections.Generic.List(Of DataCube.Query.QueryItemBase))
			For Each item As DataCube.Query.QueryItemBase In Me._items
				items.Add(item)
			Next
		End Sub


	End Class

End Namespace
