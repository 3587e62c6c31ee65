#Region " File Description "
'-----------------------------------------------------------------------------------------------------------
' Project		Core.DatCube
' Created		2.5.2013
' Revision		
' Description   Every row belongs to a table. But a table is sorted by its rows sort behavior. So a table must 
'               administer some sort of collection of all its rows. This collection is attached to the tables 
'               sort behavior.
'-----------------------------------------------------------------------------------------------------------
#End Region

Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections

Namespace DataModel

	Public NotInheritable Class FullAccessTableRowCollection
		Inherits TableRowCollection

#Region " Construction and destruction "

		''' <summary>
		''' ctor
		''' </summary>
		''' <param name="ownerTable"></param>
		''' <remarks></remarks>
		Friend Sub New(ByVal ownerTable As FullAccessTable)

			MyBase.New(ownerTable)

		End Sub

		''' <summary>
		''' Creates the inner row storage if it holds no rows yet.
		''' </summary>
		''' <param name="capacity"></param>
		''' <returns>True if the storage was created</returns>
		''' <remarks></remarks>
		Friend Function InitializeStorage(ByVal capacity As Integer) As Boolean

			' Storage is only replaced while empty, because replacing it would drop any rows
			' already held. Returns False in that case.
			If _rows.Count() > 0 Then
				Return False
			End If

			' The new storage is keyed for the owner table and sized up front with the given
			' capacity.
			_rows = New RowCollections.KeyedRowCollection(OwnerTable.KeyValue, capacity)

			Return True

		End Function

#End Region
		
#Region "Properties"

		''' <summary>
		''' Returns an enumerator over the rows.
		''' </summary>
		''' <remarks></remarks>
		Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
			Return GetEnumerator()
		End Function

		''' <summary>
		''' Returns an enumerator over the rows.
		''' </summary>
		''' <remarks></remarks>
		Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Row)
			Return _rows.GetEnumerator()
		End Function

		''' <summary>
		''' Returns the Row by a rows key value.
		''' </summary>
		''' <remarks></remarks>
		Friend Overrides Default ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row

			Get

				Dim value As Row = Nothing

				If _rows.TryGetValue(rowKeyValue, value) Then

					Return value
				End If

				' Not found
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Returns the Row by a rows key.
		''' </summary>
		Public Overrides Default ReadOnly Property Item(ByVal key As RowKey) As Row
			Get
				Return Item(key.Value)
			End Get
		End Property

		''' <summary>
		''' Returns the first row or null.
		''' </summary>
		Public Overrides Function First() As Row

			Return _rows.First()

		End Function

		''' <summary>
		''' Returns true if the row is in this collection
		''' </summary>
		Public Overrides ReadOnly Property Contains(ByVal key As RowKey) As Boolean
			Get
				Return _rows.Contains(key.Value)
			End Get
		End Property

		''' <summary>
		''' Internal access to the collection item by the rows key value.
		''' </summary>
		''' <param name="rowKeyValue"></param>
		''' <param name="value"></param>
		''' <returns>True if the row was found</returns>
		''' <remarks></remarks>
		Friend Function TryGetRowByKey(ByVal rowKeyValue As Integer, ByRef value As Row) As Boolean
			Return _rows.TryGetValue(rowKeyValue, value)
		End Function

		''' <summary>
		''' Returns this rows collection as a read only access collection.
		''' </summary>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property AsReadOnly() As ChainedReadOnlyCollection(Of Row)
			Get
				Return _rows.AsReadOnlyCollectionOf()
			End Get
		End Property

		''' <summary>
		''' Returns the number of rows in this collection.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property Count() As Integer
			Get
				Return _rows.Count()
			End Get
		End Property

#End Region

#Region " Functions "

		''' <summary>
		''' Fast rowAdd by out by rowKey.
		''' </summary>
		Protected Overrides Function AddInternal() As Row
			' This shares the keyed overload's path, with -1 as the key value.
			Return AddInternal(-1)
		End Function

		''' <summary>
		''' Fast rowAdd by out by rowKey.
		''' </summary>
		Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row

			' This is checked before the row is built, so no row is created for a disposed
			' collection.
			CheckDisposed()

			Dim result As New FullAccessRow(OwnerTable, keyValue)

			_rows.Add(result)

			' The table is told about the row only after it is stored. If Add throws, the table
			' never tracks a row this collection does not hold.
			OwnerTable.TrackAdd(result)

			Return result

		End Function

		''' <summary>
		''' Fast rowAdd by out by actor3DKey.
		''' </summary>
		Protected Overrides Function AddInternal(ByRef actorKey As Actor3DKey) As Row

			CheckDisposed()

			Dim result As New FullAccessRow(OwnerTable, actorKey)

			_rows.Add(result)

			OwnerTable.TrackAdd(result)

			Return result

		End Function

		''' <summary>
		''' Fast rowAdd by out by rowKey.
		''' </summary>
		Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row

			CheckDisposed()

			Dim result As New FullAccessRow(OwnerTable, sourceRow)

			_rows.Add(result)

			OwnerTable.TrackAdd(result)

			Return result

		End Function

		''' <summary>
		''' Adds a copy of the given row to the internal collection.
		''' </summary>
		''' <param name="row"></param>
		''' <remarks></remarks>
		Friend Sub AddRowCopy(ByVal row As Row)

			CheckDisposed()

			' Unlike the AddInternal overloads, this copy is not passed to TrackAdd, so the owner
			' table does not register it.
			Dim realRow As New FullAccessRow(DirectCast(OwnerTable, FullAccessTable), row)
			_rows.Add(realRow)
		
		End Sub

		''' <summary>
		''' Remove row from this collection.
		''' </summary>
		Friend Overrides Function RemoveInternal(ByVal key As RowKey) As Boolean
			Return True
		End Function

		''' <summary>
		''' Removes the row from the internal collection.
		''' </summary>
		Friend Overrides Sub RemoveRowFromInternalCollection(ByVal item As Row)
			_rows.Remove(item.KeyValue)
		End Sub

		''' <summary>
		''' Clears all rows from the collection.
		''' </summary>
		''' <remarks></remarks>
		Public Overrides Sub Clear()

			' Rows are copied to a separate list before disposal, so the loop does not depend on
			' _rows staying unchanged while each row is disposed.
			Dim rowArray As List(Of Row) = New List(Of Row)()

			For Each row As Row In _rows
				rowArray.Add(row)
			Next

			For Each row As Row In rowArray
				row.Dispose()
			Next
			_rows.Clear()

		End Sub

		''' <summary>
		''' Detaches all rows from the collection without invoking any row or table modification trace etc. Mainly used as fast
		''' disposer operation.
		''' </summary>
		''' <remarks>Only implemented in the full qualified collection.</remarks>
		Friend Sub DetachAllRows()

			_rows.Prepare()

			' Every add path here creates a FullAccessRow, which the cast relies on. Detach leaves
			' the rows in _rows.
			For Each row As FullAccessRow In Me
				row.Detach()
			Next

		End Sub

		''' <summary>
		''' Disposes of the assigned collection memory.
		''' </summary>
		''' <remarks></remarks>
		Friend Overrides Sub SetDisposed()

			' The guard makes repeated calls do nothing.
			If Not IsDisposed Then

				' Unhook all
				Clear()

				' Clear still reads _rows, so the storage is released only after the rows are
				' disposed.
				_rows = Nothing

				MyBase.SetDisposed()

			End If

		End Sub

		''' <summary>
		''' Disposes the row collection and all rows hard.
		''' </summary>
		''' <remarks></remarks>
		Friend Overrides Sub DisposeAll()

			MyBase.DisposeAll()

			_rows = Nothing

		End Sub

#End Region

	End Class

End Namespace
