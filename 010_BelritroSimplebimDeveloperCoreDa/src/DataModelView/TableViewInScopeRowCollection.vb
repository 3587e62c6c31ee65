Namespace DataModelView

	''' <summary>
	''' The rows of a TableView that are in scope, kept in a list keyed by each row's integer key
	''' value.
	''' </summary>
	Public Class TableViewInScopeRowCollection
		Implements IEnumerable(Of RowView)

#Region " Private members "

		Private _TableView As TableView
		Private _Rows As RowViewKeyedList
		Private _isDisposed As Boolean

		Friend Sub New(ByVal parent As TableView, ByVal capacity As Integer)
			Me._TableView = parent
			' The parent must not be Nothing, since its KeyValue seeds the keyed list; capacity
			' only presizes storage.
			Me._Rows = New RowViewKeyedList(parent.KeyValue, capacity)
		End Sub

		Friend Sub Add(ByVal rowView As RowView)
			Me._Rows.OnAdd(rowView)
		End Sub

		Friend Function QueryAdd(ByVal rowView As RowView) As Boolean
			Return Me._Rows.QueryAdd(rowView)
		End Function

		Friend Function Remove(ByVal rowView As RowView) As Boolean
			Return Me._Rows.Remove(rowView)
		End Function

#End Region

#Region " metadata "

		''' <summary>Returns the number of elements in the collection.</summary>
		Public ReadOnly Property Count() As Integer
			Get
				Return Me._Rows.Count
			End Get
		End Property


		''' <summary>Returns the first Row or Nothing.</summary>
		Public ReadOnly Property First() As RowView
			Get
				' The first row in enumeration order, or Nothing when the collection is empty.
				For Each firstRow As RowView In Me
					Return firstRow
				Next
				Return Nothing
			End Get
		End Property

		'''<summary>Reduces unused internal storage.</summary>
		Public Sub TrimExcess()
			Me._Rows.TrimExcess()
		End Sub

#End Region

#Region " references "

		''' <summary>Returns a ReferenceValueList containing references to all of the copied rows. Model rows are returned when requested.</summary>
		Public Function GetRowReferences() As DataModel.CellValues.ReferenceValueList

			Dim list As New DataModel.CellValues.ReferenceValueList(True)
			For Each row In Me
				list.Add(row.Reference)
			Next
			Return list

		End Function

#End Region

#Region " row wrapper access "

		'''<summary>Provides access to associated RowView objects.</summary>
		Default Public ReadOnly Property Item(ByVal modelrow As DataModel.Row) As RowView
			Get
				' All Item overloads resolve to the integer key, so a Row and its RowKey give the
				' same RowView.
				Return Me.Item(modelrow.KeyValue)
			End Get
		End Property

		'''<summary>Provides access to associated RowView objects.</summary>
		Default Public ReadOnly Property Item(ByVal key As Identification.RowKey) As RowView
			Get
				Return Me.Item(key.Value)
			End Get
		End Property

		'''<summary>Provides access to associated RowView objects by index.</summary>
		Default Friend ReadOnly Property Item(ByVal rowKeyValue As Integer) As RowView
			Get
				Dim view As RowView = Nothing
				' A missing key returns Nothing rather than throwing, so callers must test the
				' result.
				If Me._Rows.TryItem(rowKeyValue, view) Then Return view
				Return Nothing
			End Get
		End Property

		'''<summary>Tests membership by row.</summary>
		Public ReadOnly Property Contains(ByVal modelRow As DataModel.Row) As Boolean
			Get
				Return Me.Contains(modelRow.KeyValue)
			End Get
		End Property

		'''<summary>Tests membership by rowKey.</summary>
		Public ReadOnly Property Contains(ByVal key As Identification.RowKey) As Boolean
			Get
				Return Me.Contains(key.Value)
			End Get
		End Property

		'''<summary>Tests membership by keyValue.</summary>
		Friend ReadOnly Property Contains(ByVal rowKeyValue As Integer) As Boolean
			Get
				Return Me._Rows.Contains(rowKeyValue)
			End Get
		End Property

		'''<summary>Tries to get a RowView by a Row, returns false if not found.</summary>
		Public Function TryGetRow(ByVal modelRow As DataModel.Row, ByRef row As RowView) As Boolean
			Return Me._Rows.TryItem(modelRow.KeyValue, row)
		End Function

		'''<summary>Tries to get a rowView by a RowKey, returns false if not found.</summary>
		Public Function TryGetRow(ByVal key As Identification.RowKey, ByRef row As RowView) As Boolean
			Return Me._Rows.TryItem(key.Value, row)
		End Function

		'''<summary>Tries to get a RowView by its rowKeyValue, returns false if not found.</summary>
		Friend Function TryGetRow(ByVal rowKeyValue As Integer, ByRef row As RowView) As Boolean
			Return Me._Rows.TryItem(rowKeyValue, row)
		End Function

#End Region

#Region " IEnumerable implementation "

		'''<summary>Returns an enumerator that iterates through the collection.</summary>
		Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowView) _
		Implements IEnumerable(Of RowView).GetEnumerator

			Return Me._Rows.GetEnumerator
		End Function

		'''<summary>Returns an enumerator that iterates through the collection.</summary>
		Public Function GetEnumerator1() As System.Collections.IEnumerator _
		Implements IEnumerable.GetEnumerator

			Return Me.GetEnumerator
		End Function

#End Region

#Region " disposing "

		Friend Sub Dispose()
			'disposing occurs in cascade, so it can already have been disposed.
			If Not Me.IsDisposed Then
				' Every row view is disposed before the list is cleared, so detached rows that are
				' still members are disposed too.
				For Each rowView In Me._Rows
					'as for the columns, these objects can be detached, but they are still part of this collection.
					rowView.Dispose()
				Next
				Me._Rows.Clear()
				' After this, Count, enumeration and lookups have no list to read, so the
				' collection must not be used once disposed.
				Me._Rows = Nothing
				Me._TableView = Nothing
				' The flag is set last; further calls from the disposal cascade then do nothing.
				Me._isDisposed = True
			End If
		End Sub

		Public ReadOnly Property IsDisposed() As Boolean
			Get
				Return Me._isDisposed
			End Get
		End Property

		Private Sub CheckDisposed()
			If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
		End Sub

#End Region

	End Class

End Namespace
