' Walks one column of a table cell by cell. It drives the table's row enumerator and, for each
' current row, picks the cell stored under the column's key. The row enumerator alone holds the
' position, so MoveNext and Reset simply pass through to it.
Namespace DataModel
	Public Class MemoryStreamColumnCellEnumerator
		Implements IEnumerator(Of Cell)
		#Region "Fields"

		Private _column As ColumnBase

		Private _rowEnumerator As IEnumerator(Of Row)
		Private _disposed As Boolean
		#End Region
		#Region "Constructors"

		Friend Sub New(ByVal column As ColumnBase)
			MyBase.New
			Me._column = column
			Me._rowEnumerator = Me._column.Table.Rows.GetEnumerator
		End Sub
		#End Region
		#Region "Properties "

		Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
			Get
				' Reads the row enumerator's Current, so it has meaning only after MoveNext has
				' returned True. The cell is looked up by the column's KeyValue, not by its index.
				Return Me._rowEnumerator.Current.Cells(Me._column.KeyValue)
			End Get
		End Property

		Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
			Get
				Return Me.Current
			End Get
		End Property
		#End Region
		#Region "Methods "

		Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
			Return Me._rowEnumerator.MoveNext
		End Function

		Public Sub Reset() Implements IEnumerator.Reset
			Me._rowEnumerator.Reset
		End Sub

		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not(Me._disposed) Then
				If (disposing) Then
					Me._column = Nothing
					Me._rowEnumerator = Nothing
				End If
				Me._disposed = true
			End If
		End Sub

		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Me.Dispose(true)
			GC.SuppressFinalize(Me)
		End Sub
		#End Region
	End Class
End Namespace
