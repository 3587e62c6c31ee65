' Walks the rows of the column's table and, for each current row, looks up the cell stored under
' the column's key value, so moving and resetting simply delegate to the row enumerator.
Namespace DataModel
  '''<exclude/>
  Public Class StreamColumnCellEnumerator
    Implements IEnumerator(Of Cell)


    Private _column As ColumnBase
    Private _rowEnumerator As IEnumerator(Of Row)

    Friend Sub New(column As ColumnBase)
      MyBase.new
      _column = column
      ' The row enumerator is taken once here, so the cells come out in the table's row order.
      _rowEnumerator = _column.Table.Rows.GetEnumerator
    End Sub

    Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
      Get
        ' Only meaningful after MoveNext returned True; the cell is looked up again on every read
        ' rather than cached.
        Return _rowEnumerator.Current.Cells.Item(_column.KeyValue)
      End Get
    End Property

    Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
      Get
        Return Current
      End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator(Of Cell).MoveNext
      Return _rowEnumerator.MoveNext
    End Function

    Public Sub Reset() Implements IEnumerator(Of Cell).Reset
      _rowEnumerator.Reset()
    End Sub

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
      ' A repeated call skips the cleanup, and the references are cleared only when disposing is
      ' True.
      If Not Me.disposedValue Then
        If disposing Then
          _column = Nothing
          _rowEnumerator = Nothing
        End If
      End If
      Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie oben in der Bereinigungsmethode für Dispose(disposing As Boolean) Bereinigungscode ein.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

  End Class
End Namespace
