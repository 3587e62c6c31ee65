Namespace DataModel
    ''' <summary>
    ''' Represents a row cell enumerator which provides a full control of the enumeration and cell access.
    ''' </summary>
    Public Class FullAccessColumnCellEnumerator
        Implements System.Collections.Generic.IEnumerator(Of Cell)

        Private _column As ColumnBase
        Private _rowEnumerator As System.Collections.Generic.IEnumerator(Of Row)
        Private _isDisposed As Boolean

        ''' <summary>
        ''' The rows are taken from the column's table at creation, so the column and its Table must
        ''' not be Nothing.
        ''' </summary>
        Friend Sub New(column As ColumnBase)
            _column = column
            _rowEnumerator = column.Table.Rows.GetEnumerator
        End Sub

        Public ReadOnly Property Current As Cell Implements System.Collections.Generic.IEnumerator(Of Cell).Current
            Get
                ' The cell is looked up by column key in the current row on every read, so no cell
                ' is held between calls.
                Return _rowEnumerator.Current.Cells(_column.KeyValue)
            End Get
        End Property

        Private ReadOnly Property System_Collections_IEnumerator_Current As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Yields one cell per row, in the table's row order; an empty table makes the first
            ' call return False.
            Return _rowEnumerator.MoveNext
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _rowEnumerator.Reset()
        End Sub

#Region "IDisposable Support"

        ''' <summary>
        ''' This only clears references, so any later Current, MoveNext or Reset fails with
        ''' NullReferenceException; repeated calls do nothing more.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._isDisposed Then
                If disposing Then
                    Me._column = Nothing
                    _rowEnumerator = Nothing
                End If
            End If
            Me._isDisposed = True
        End Sub


        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
