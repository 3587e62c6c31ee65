' Walks the cells of one StreamRow in the order of its table's columns, skipping any column where
' the row holds no value. MoveNext drives an enumerator over the table's columns and asks the
' parent row for each column's cell. Current returns the last cell found. Reset rewinds the column
' walk, and Dispose releases the row, the column enumerator and the current cell.
Imports System.Collections
Imports System.Collections.Generic

Namespace DataModel

    Public NotInheritable Class StreamRowCellEnumerator
        Implements IEnumerator(Of Cell)

#Region " CONSTRUCTOR "

        Friend Sub New(ByVal parent As StreamRow)
            _parent = parent
            ' Columns come from the parent row's table, so cells come out in table column order.
            _columnEnumerator = _parent.Table.Columns.GetEnumerator()
        End Sub

#End Region ' CONSTRUCTOR

#Region " PROPERTIES "

#Region " IENumerator(Of Cell) "

        Public ReadOnly Property Current As Cell Implements IEnumerator(Of Cell).Current
            Get
                ' Holds the default Cell value before the first MoveNext and after Reset.
                Return _currentCell
            End Get
        End Property

#Region " PRIVATE "

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

#End Region ' PRIVATE

#End Region ' IENumerator(Of Cell)

#End Region ' PROPERTIES

#Region " METHODS "

#Region " IENumerator(Of Cell) "

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Keeps advancing until a column gives a cell with a value. For a row with values only
            ' in columns 1 and 3 of three, this yields two cells. When the columns run out it
            ' returns False, and Current keeps the last cell examined, which may have no value.
            Do
                If Not _columnEnumerator.MoveNext() Then
                    Return False
                End If

                ' The cell is looked up by the column's KeyValue.
                _currentCell = _parent.GetCell(_columnEnumerator.Current.KeyValue)
            Loop Until _currentCell.HasValue

            Return True
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _columnEnumerator.Reset()
            _currentCell = Nothing
        End Sub

#End Region ' IENumerator(Of Cell)

#Region " IDisposable "

        ''' <summary>
        ''' Only the first call does any work. With disposing True the references are cleared, and
        ''' in either case the instance is then marked as disposed.
        ''' </summary>
        Public Sub Dispose(ByVal disposing As Boolean)
            '== INIT ===============================
            If _isDisposed Then
                Return
            End If

            If disposing Then
                '== DISPOSE THEM =======================
                _parent = Nothing
                _columnEnumerator = Nothing
                _currentCell = Nothing
            End If

            '== FINISH =============================
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region ' IDisposable

#End Region ' METHODS

#Region " FIELDS "

        Private _parent As StreamRow
        Private _columnEnumerator As IEnumerator(Of ColumnBase)
        Private _currentCell As Cell

        Private _isDisposed As Boolean   ' To detect redundant calls

#End Region ' FIELDS

    End Class

End Namespace
