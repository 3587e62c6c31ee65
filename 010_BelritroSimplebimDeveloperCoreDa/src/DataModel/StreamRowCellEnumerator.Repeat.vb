' Yields the cells of one stream row by walking its table's columns in order, asking the row for
' the cell under each column's key, and skipping cells without a value. Dispose drops the held
' references.
Namespace DataModel
Public NotInheritable Class StreamRowCellEnumerator
	Implements IEnumerator(Of Cell)

	Private mRow As StreamRow
	Private mColumnEnumerator As IEnumerator(Of ColumnBase)
	Private mCurrent As Cell
	Private mDisposed As Boolean

	Friend Sub New(parent As StreamRow)
		mRow = parent
		mColumnEnumerator = mRow.Table.Columns.GetEnumerator()
	End Sub

	Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
		Get
			Return mCurrent
		End Get
	End Property

	Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
		Get
			Return Me.Current
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		' Columns whose cell has no value are skipped, so with columns A, B and C where only C has
		' a value, the first MoveNext returns C and the next one returns False.
		Do While mColumnEnumerator.MoveNext()
			mCurrent = mRow.GetCell(mColumnEnumerator.Current.KeyValue)
			If mCurrent.HasValue Then
				Return True
			End If
		Loop
		Return False
	End Function

	''' <summary>
	''' After a reset, Current is Nothing until MoveNext is called again.
	''' </summary>
	Public Sub Reset() Implements IEnumerator.Reset
		mColumnEnumerator.Reset()
		mCurrent = Nothing
	End Sub

	Public Sub Dispose(disposing As Boolean)
		If Not mDisposed Then
			If disposing Then
				mRow = Nothing
				mColumnEnumerator = Nothing
				mCurrent = Nothing
			End If
		End If
		mDisposed = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

End Class
End Namespace
