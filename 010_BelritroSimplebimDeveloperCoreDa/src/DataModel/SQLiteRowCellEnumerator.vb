' Enumerates a SQLiteRow's cells by walking its parent table's columns and asking the row for each
' column's cell, yielding only cells that have a value. The column enumerator is taken once in the
' constructor, so Reset rewinds it, and Dispose drops all held references.
Namespace DataModel
    Public NotInheritable Class SQLiteRowCellEnumerator
        Implements IEnumerator(Of Cell)

#Region "Constructors/destructors"

        Friend Sub New(ByVal parent As SQLiteRow)
            mRow = parent
            mColumnEnumerator = parent.Table.Columns.GetEnumerator
        End Sub

#End Region

#Region "Fields"

        Private mRow As SQLiteRow
        Private mColumnEnumerator As IEnumerator(Of ColumnBase)
        Private mCell As Cell
        Private isDisposed As Boolean

#End Region

#Region "Implemented Interfaces"

        ''' <summary>
        ''' Returns the current column cell.
        ''' </summary>
        Public ReadOnly Property Current() As Cell Implements System.Collections.Generic.IEnumerator(Of Cell).Current
            Get
                Return mCell
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

GoAhead:
            ' Loops through GoTo until some column's cell has a value; valueless cells are
            ' skipped, so after a True return Current holds a cell with a value.
            If Me.mColumnEnumerator.MoveNext Then
                Me.mCell = Me.mRow.GetCell(Me.mColumnEnumerator.Current.Key)
                If Me.mCell.HasValue Then
                    Return True
                End If
                GoTo GoAhead

            End If

            ' Once the columns run out, mCell still holds the last examined cell, which may have
            ' no value.
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me.mColumnEnumerator.Reset()
            ' Current returns Nothing until the next MoveNext.
            Me.mCell = Nothing
        End Sub

        Public Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeated Dispose calls do nothing.
            If Not Me.isDisposed Then
                If disposing Then
                    Me.mRow = Nothing
                    Me.mColumnEnumerator = Nothing
                    Me.mCell = Nothing
                End If
                Me.isDisposed = True
            End If

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
End Namespace
