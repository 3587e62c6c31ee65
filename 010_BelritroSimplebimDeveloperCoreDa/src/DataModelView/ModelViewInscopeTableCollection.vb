' Holds the table views that are in scope for a parent ModelView in two stores: an ordered list
' used for enumeration and a dictionary keyed by each table's integer key value used for lookup.
' The public Item, Contains and TryGetTable overloads turn a name, identity, identity key, model
' table or table key into that integer, asking the parent's model where needed, and all end in the
' Friend integer overloads. Add and Remove update both stores and report each change to the
' parent. Dispose disposes every held view and releases both stores and the parent link.
Namespace DataModelView
	Public Class ModelViewInscopeTableCollection
		Implements IEnumerable(Of TableView)

		Private _modelTableView As ModelView
		''' <summary>
		''' Keeps views in the order they were added; must hold the same views as _itemsDictionary.
		''' </summary>
		Private _items As List(Of TableView)
		''' <summary>
		''' Maps each view's KeyValue to the view; every lookup and Contains ends here.
		''' </summary>
		Private _itemsDictionary As Dictionary(Of Integer, TableView)
		Private _isDisposed As Boolean

#Region " Construction & destruction "

		''' <summary>
		''' capacity presizes both the list and the dictionary.
		''' </summary>
		Friend Sub New(parent As ModelView,
					   capacity As Integer)
			Me._modelTableView = parent
			Me._items = New List(Of TableView)(capacity)
			Me._itemsDictionary = New Dictionary(Of Integer, TableView)(capacity)
		End Sub

#End Region

#Region " Add & remove "

		Public ReadOnly Property Count As Integer
			Get
				Return Me._items.Count
			End Get
		End Property

		''' <summary>
		''' Only the list is trimmed; the dictionary keeps its capacity.
		''' </summary>
		Public Sub TrimExcess()
			Me._items.TrimExcess()
		End Sub

		''' <summary>
		''' A second view with an existing KeyValue makes Dictionary.Add throw ArgumentException,
		''' and then the parent is not notified.
		''' </summary>
		Friend Sub Add(tableView As TableView)
			Me._items.Add(tableView)
			Me._itemsDictionary.Add(tableView.KeyValue, tableView)
			Me._modelTableView.NotifyScopeTableAdd(tableView)
		End Sub

		''' <summary>
		''' Only the dictionary entry changes; the list and the parent are left untouched.
		''' </summary>
		Friend Sub SetToItemsDictionary(tableKeyValue As Integer, tableView As TableView)
			' drasticly important: set instead of add
			Me._itemsDictionary(tableKeyValue) = tableView
		End Sub

		''' <summary>
		''' guid is the table's integer key value. An unknown key returns False without notifying
		''' the parent. The flag from NotifyScopeTableRemoving is handed unchanged to
		''' NotifyScopeTableRemoved, and True is returned whatever that flag is.
		''' </summary>
		Friend Function Remove(guid As Integer) As Boolean
			Dim tableView As TableView = Nothing
			If Me._itemsDictionary.TryGetValue(guid, tableView) Then
				Dim removed As Boolean = Me._modelTableView.NotifyScopeTableRemoving(tableView)
				' List.Remove searches linearly by equality.
				Me._items.Remove(tableView)
				Me._itemsDictionary.Remove(guid)
				Me._modelTableView.NotifyScopeTableRemoved(guid, removed)

				Return True
			End If

			Return False
		End Function

#End Region

#Region " Item access "

		''' <summary>
		''' The name is resolved through the parent's model tables. Nothing comes back both for a
		''' name the model lacks and for a model table that is not in scope.
		''' </summary>
		Default Public ReadOnly Property Item(key As String) As TableView
			Get
				Me.AssertNotDisposed()

				Dim modelTable As DataModel.Table =
					Me._modelTableView.Model.Tables(key)

				If Not (modelTable Is Nothing) Then
					Return Me.Item(modelTable.KeyValue)
				End If

				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Goes through the IdentityKey overload, so the disposal check happens there.
		''' </summary>
		Default Public ReadOnly Property Item(identity As Identification.IdentityBase) As TableView
			Get
				Return Me.Item(identity.Key)
			End Get
		End Property

		Default Public ReadOnly Property Item(key As Identification.IdentityKey) As TableView
			Get
				Me.AssertNotDisposed()

				Dim modelTable As DataModel.Table =
					Me._modelTableView.Model.Tables(key)

				If Not (modelTable Is Nothing) Then
					Return Me.Item(modelTable.KeyValue)
				Else

					Return Nothing
				End If
			End Get
		End Property

		Default Public ReadOnly Property Item(modelTable As DataModel.Table) As TableView
			Get
				Return Me.Item(modelTable.KeyValue)
			End Get
		End Property

		Default Public ReadOnly Property Item(key As Identification.TableKey) As TableView
			Get
				Return Me.Item(key.Value)
			End Get
		End Property

		''' <summary>
		''' A missing key gives Nothing rather than throwing. No disposal check is made here.
		''' </summary>
		Friend Default ReadOnly Property Item(tableKeyValue As Integer) As TableView
			Get
				Dim tableView As TableView = Nothing

				If Me._itemsDictionary.TryGetValue(tableKeyValue, tableView) Then
					Return tableView
				End If

				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Same resolution as the string Item; an unknown name gives False.
		''' </summary>
		Public ReadOnly Property Contains(key As String) As Boolean
			Get
				Me.AssertNotDisposed()

				Dim modelTable As DataModel.Table =
					Me._modelTableView.Model.Tables(key)

				If Not (modelTable Is Nothing) Then
					Return Me.Contains(modelTable.KeyValue)
				End If

				Return False
			End Get
		End Property

		Public ReadOnly Property Contains(identity As Identification.IdentityBase) As Boolean
			Get
				Return Me.Contains(identity.Key)
			End Get
		End Property

		Public ReadOnly Property Contains(key As Identification.IdentityKey) As Boolean
			Get
				Me.AssertNotDisposed()

				Dim modelTable As DataModel.Table =
					Me._modelTableView.Model.Tables(key)

				If Not (modelTable Is Nothing) Then
					Return Me.Contains(modelTable.KeyValue)
				Else
					Return False

				End If
			End Get
		End Property

		Public ReadOnly Property Contains(table As DataModel.Table) As Boolean
			Get
				Return Me.Contains(table.KeyValue)
			End Get
		End Property

		Public ReadOnly Property Contains(key As Identification.TableKey) As Boolean
			Get
				Return Me.Contains(key.Value)
			End Get
		End Property

		Friend ReadOnly Property Contains(tableKeyValue As Integer) As Boolean
			Get
				Return Me._itemsDictionary.ContainsKey(tableKeyValue)
			End Get
		End Property

		''' <summary>
		''' If the model has no such table, table is never assigned and keeps the caller's value. If
		''' the table is known but not in scope, TryGetValue sets it to Nothing.
		''' </summary>
		Public Function TryGetTable(key As String,
									ByRef table As TableView) As Boolean
			Me.AssertNotDisposed()

			Dim modelTable As DataModel.Table =
				Me._modelTableView.Model.Tables(key)

			If modelTable Is Nothing = False Then
				Return Me.TryGetTable(modelTable.KeyValue,
									  table)
			Else
				Return False

			End If
		End Function

		Public Function TryGetTable(identity As Identification.IdentityBase,
									ByRef table As TableView) As Boolean
			Return Me.TryGetTable(identity.Key,
								  table)
		End Function

		Public Function TryGetTable(key As Identification.IdentityKey,
									ByRef table As TableView) As Boolean
			Me.AssertNotDisposed()

			Dim modelTable As DataModel.Table =
				Me._modelTableView.Model.Tables(key)

			If modelTable Is Nothing Then
				Return False
			Else

				Return Me.TryGetTable(modelTable.KeyValue,
									  table)
			End If
		End Function

		Public Function TryGetTable(modelTable As DataModel.Table,
									ByRef table As TableView) As Boolean
			Return Me.TryGetTable(modelTable.KeyValue,
								  table)
		End Function

		Public Function TryGetTable(key As Identification.TableKey,
									ByRef table As TableView) As Boolean
			Return Me.TryGetTable(key.Value,
								  table)
		End Function

		Friend Function TryGetTable(tableKeyValue As Integer,
									ByRef table As TableView) As Boolean
			Return Me._itemsDictionary.TryGetValue(tableKeyValue, table)
		End Function

#End Region

#Region " IEnumerable(Of TableView).GetEnumerator "

		''' <summary>
		''' Enumerates the list, so order follows Add. Calling Add or Remove during enumeration
		''' makes the list enumerator throw InvalidOperationException.
		''' </summary>
		Public Function GetEnumerator() As IEnumerator(Of TableView) _
		Implements IEnumerable(Of TableView).GetEnumerator
			Return Me._items.GetEnumerator
		End Function

		Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Me.GetEnumerator()
		End Function

#End Region

#Region " IDisposable Support "

		''' <summary>
		''' A second call returns at once. Each view in the list is disposed before the list is
		''' cleared.
		''' </summary>
		Friend Sub Dispose()
			If Me.IsDisposed Then
				Return
			End If

			Me._itemsDictionary.Clear()
			Me._itemsDictionary = Nothing

			Dim tableView As TableView
			For Each tableView In Me._items
				tableView.Dispose()
			Next

			Me._items.Clear()
			Me._items = Nothing

			Me._modelTableView = Nothing

			Me._isDisposed = True
		End Sub

		Public ReadOnly Property IsDisposed As Boolean
			Get
				Return Me._isDisposed
			End Get
		End Property

		''' <summary>
		''' Called only by the overloads that query the parent model.
		''' </summary>
		Private Sub AssertNotDisposed()
			If Me.IsDisposed Then
				Throw New ObjectDisposedException(Me.GetType.FullName)
			End If
		End Sub

#End Region

	End Class
End Namespace
