' Walks the rows of a MemoryStreamTable that are stored as fixed-size slots in one contiguous
' buffer shared with the table. Each MoveNext seeks to the next slot, reads its 32-bit length
' prefix and wraps the slot's start offset and length in a new MemoryStreamRow. Row count and row
' size are copied from the table at construction and copied again on Reset.
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    Public Class MemoryStreamTableRowEnumerator
        Implements IEnumerator(Of Row)

        Private _parent As MemoryStreamTable
        Private _rowCount As Integer
        Private _currentPosition As Integer
        ''' <summary>
        ''' Stride between rows, so row n starts at byte n times this value.
        ''' </summary>
        Private _rowSizeInBytes As Integer
        Private _current As MemoryStreamRow
        Private _buffer As ContiguousMemoryStream

        Friend Sub New(parent As MemoryStreamTable)
            _parent = parent
            ' Starts at -1 so the first MoveNext lands on row 0.
            _currentPosition = -1
            _rowCount = parent.TableRowCount
            _rowSizeInBytes = parent.TableRowSizeInBytes
            _buffer = parent.Buffer
        End Sub

        Public ReadOnly Property Current As Row Implements IEnumerator(Of Row).Current
            Get
                Return _current
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Stops once the next index would reach the count; with 3 rows and position 2, 3 <= 3
            ' returns False, and an empty table returns False on the first call.
            If _rowCount <= _currentPosition + 1 Then
                Return False
            End If

            _currentPosition += 1

            ' For example, a row size of 40 at position 2 gives offset 80.
            Dim startPos As Integer = _currentPosition * _rowSizeInBytes
            _buffer.Seek(startPos, SeekOrigin.Begin)
            ' Seeking moves the position of the buffer shared with the table, then the slot's
            ' first four bytes are read as the row length.
            Dim length As Integer = _buffer.ReadInt32()
            _current = New MemoryStreamRow(_parent, length, startPos)
            Return True
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _currentPosition = -1
            ' Re-reads count and size from the table, so later calls use the table's current
            ' values.
            _rowCount = _parent.TableRowCount
            _rowSizeInBytes = _parent.TableRowSizeInBytes
            _current = Nothing
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If _disposed Then
                Return
            End If

            If disposing Then
                _parent = Nothing
                _current = Nothing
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
