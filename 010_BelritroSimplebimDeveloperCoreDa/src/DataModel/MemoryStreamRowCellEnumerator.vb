' Walks one row across every column of its table. It drives the table's column enumerator and asks
' the row for the cell under each column's key. GetCell goes through the row's MemoryStreamTable,
' so every access to Current calls into the table again instead of reading a cell held by the
' enumerator.
Namespace DataModel
	Public Class MemoryStreamRowCellEnumerator
		Implements IEnumerator(Of Cell)
		#Region "Fields"

		Private _row As MemoryStreamRow

		Private _columnEnumerator As IEnumerator(Of ColumnBase)
		Private _disposed As Boolean
		#End Region
		#Region "Constructors"

		Friend Sub New(ByVal parent As MemoryStreamRow)
			MyBase.New
			Me._row = parent
			Me._columnEnumerator = Me._row.Table.Columns.GetEnumerator
		End Sub
		#End Region
		#Region "Properties "

		Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
			Get
				Dim column As ColumnBase = Me._columnEnumerator.Current
				' Has meaning only after MoveNext has returned True, because the column comes from
				' the column enumerator's current position.
				Return Me._row.GetCell(column.KeyValue)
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
			Return Me._columnEnumerator.MoveNext
		End Function

		Public Sub Reset() Implements IEnumerator.Reset
			Me._columnEnumerator.Reset
		End Sub

		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not(Me._disposed) Then
				If (disposing) Then
					Me._row = Nothing
					Me._columnEnumerator = Nothing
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
