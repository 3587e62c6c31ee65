' Walks the cells of a single column. It asks the column's SQLiteTable for that column's cell set
' once, at construction, and forwards Current, MoveNext and Reset to the set's own enumerator.
' Dispose drops both references, so the enumerator must not be used afterwards.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace DataModel
    Public Class SQLiteColumnCellEnumerator
        Implements IEnumerator(Of Cell)
        Private _cellKeys As ChainedHashSet(Of Cell)
        Private _enumerator As IEnumerator(Of Cell)
        Private _disposed As Boolean

        Friend Sub New(ByVal column As ColumnBase)
            MyBase.New()
            ' The column's table must be an SQLiteTable, or the cast throws InvalidCastException.
            _cellKeys = CType(column.Table, SQLiteTable).GetColumnCells(column)
            _enumerator = _cellKeys.GetEnumerator()
        End Sub

        Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
            Get
                Return _enumerator.Current
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements System.Collections.IEnumerator.Current
            Get
                Return [Current]
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Return _enumerator.MoveNext()
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _enumerator.Reset()
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeated Dispose calls no-ops; only managed references are held, so
            ' only they are cleared.
            If Not Me._disposed Then
                If disposing Then
                    _cellKeys = Nothing
                    _enumerator = Nothing
                End If

                Me._disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
