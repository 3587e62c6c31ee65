' Walks the cells of one column by stepping the column table's row enumerator and looking up each
' row's cell by the column key. MoveNext and Reset just forward to that row enumerator, and
' Current does the lookup anew on every read.
Namespace DataModel

    Public Class StreamColumnCellEnumerator
        Implements IEnumerator(Of Cell)

        Private _column As ColumnBase
        Private _rowEnumerator As IEnumerator(Of Row)

        Friend Sub New(column As ColumnBase)
            _column = column
            ' Obtained once here; all iteration state lives in this row enumerator.
            _rowEnumerator = _column.Table.Rows.GetEnumerator()
        End Sub

        Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
            Get
                ' Only meaningful after MoveNext has returned True, since it reads the row
                ' enumerator's current row.
                Dim row As Row = _rowEnumerator.Current
                ' Looks the cell up by the column key rather than by position in the row.
                Dim cell As Cell = CType(row.Cells(_column.Key), Cell)
                Return cell
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return _rowEnumerator.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _rowEnumerator.Reset()
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If _disposed Then
                Return
            End If

            ' Drops the reference to the row enumerator without disposing it.
            If disposing Then
                _column = Nothing
                _rowEnumerator = Nothing
            End If

            ' Note disposing has been done.
            _disposed = True
        End Sub
        Private _disposed As Boolean = False

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
