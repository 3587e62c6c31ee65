Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports System.IO

Namespace DataModel


    ''' <summary>
    ''' Each row in the row stream is the row key as an Int32, followed by one Int32 slot per
    ''' registered column. A slot holds the position of the cell's value in the value stream, or -1
    ''' when the cell is empty. Referenced-by columns get no slot, and their cells are kept in the
    ''' row's Cells collection.
    ''' </summary>
    Public Class MemoryStreamTable
        Inherits Table


        ' the rows of the table: the key of each row followed by the positions of its values in the value stream
        Private _stream As ContiguousMemoryStream
        ' the serialized cell values
        Private _valueStream As ContiguousMemoryStream
        ' a BinaryReader placed over the value stream for reading cell values
        Private _reader As BinaryReader
        ' dictionary for mapping column keys to their respective indices in the rows
        Private _columnKeyToIndexMapping As Dictionary(Of Integer, Integer)

        ' dictionary for mapping the indices in the rows back to the column keys
        Private _indexToColumnKeyMapping As Dictionary(Of Integer, Integer)

        ' a value indicating whether the next row is the first one added to the table
        Private _isFirstRow As Boolean

        ' the size of one row (in number of bytes)
        Private _rowSize As Integer
        ' number of columns stored in a row
        Private _columnCount As Integer
        ' the first key in this table
        Private _firstRowKey As Integer
        ' the last key in this table
        Private _lastRowKey As Integer
        ' number of rows in this table
        Private _rowCount As Integer
        ' dictionary of the cell identity keys and the type names of the respective cells
        Private _typeNames As Dictionary(Of CellKey, String)


        Friend Sub New(ByVal identity As IdentityBase, ByVal parent As Model, ByVal keyValue As Integer, ByVal initialColumnCapacity As Integer)
            MyBase.New(identity, parent, keyValue, initialColumnCapacity)
            init()
        End Sub

        ' converts another table: each row is written again with its key and cell values
        Friend Sub New(ByVal source As Table)
            MyBase.New(source)
            init()
            For Each sourceRow As Row In source.Rows
                Dim newRow As Row = CreateRow(sourceRow.KeyValue)
                For Each sourceCell As Cell In sourceRow.Cells
                    newRow.Cells.Add(sourceCell.Column.Key, sourceCell.Value, sourceCell.TypeName)
                Next
            Next
        End Sub

        ' initializes the table
        Private Sub init()
            ' _isFirstRow is set to True so that the columns are registered when the first row is
            ' added.
            reset()
            _columnKeyToIndexMapping = New Dictionary(Of Integer, Integer)
            _indexToColumnKeyMapping = New Dictionary(Of Integer, Integer)
            _typeNames = New Dictionary(Of CellKey, String)
            _isFirstRow = True
        End Sub

        ' resets the table
        Private Sub reset()
            ' initialize a serialization stream for the rows
            _stream = New ContiguousMemoryStream
            ' initialize a serialization stream for the values
            _valueStream = New ContiguousMemoryStream
            ' binary reader for the values
            _reader = New BinaryReader(_valueStream)

            ' set the fences and the number of rows to 0
            _firstRowKey = 0
            _lastRowKey = 0
            _rowCount = 0

        End Sub

        ' the number of bytes used by the table
        Public ReadOnly Property ByteCount As Integer
            Get
                ' CInt throws an OverflowException if the two lengths together exceed
                ' Integer.MaxValue.
                Return CInt(_stream.Length + _valueStream.Length)
            End Get
        End Property

        ' the number of bytes used for the rows
        Public ReadOnly Property RowByteCount As Integer
            Get
                Return CInt(_stream.Length)
            End Get
        End Property

        ' the number of bytes used for the cells 
        Public ReadOnly Property CellByteCount As Integer
            Get
                Return CInt(_valueStream.Length)
            End Get
        End Property

        Public Overrides ReadOnly Property TableType As TableType
            Get
                Return TableType.MemoryStream
            End Get
        End Property

        ' a value indicating whether this table contains no rows
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' This is based on the stream length, so the table also counts as empty once
                ' RemoveRow has dropped every row.
                Return _stream.Length = 0
            End Get
        End Property

        ' the rows in this table
        Public Overrides ReadOnly Property Rows As TableRowCollection
            Get
                Return New MemoryStreamTableRowCollection(Me)
            End Get
        End Property

        ' tries to get the row with the given key
        Public Overrides Function TryGetRow(ByVal key As RowKey, ByRef item As Row) As Boolean

            ' The key is unwrapped and the integer overload does the lookup.
            Return TryGetRow(key.Value, item)

        End Function


        ' tries to get the row with the given key
        Friend Overrides Function TryGetRow(ByVal rowKeyValue As Integer, ByRef item As Row) As Boolean

            Dim position As Long

            If TryGetRowPosition(rowKeyValue, position) Then

                ' the row was found

                item = New MemoryStreamRow(Me, rowKeyValue, CInt(position))

                Return True

            End If

            ' the row was not found

            Return False

        End Function

        ' tries to get the position of the row with the given key in the row stream
        Private Function TryGetRowPosition(ByVal rowKeyValue As Integer, ByRef position As Long) As Boolean

            ' boundaries of the binary search
            Dim min As Integer, max As Integer, mid As Integer

            ' key read from the stream
            Dim checkValue As Integer

            ' check whether the key is in the range of the table
            If rowKeyValue >= _firstRowKey AndAlso rowKeyValue <= _lastRowKey Then

                ' If the row count equals the span of the fences, there are no gaps between keys,
                ' so the position is computed directly. For example, keys 10..14 across 5 rows put
                ' key 12 at row index 2. Both this shortcut and the binary search below depend on
                ' the rows being stored in ascending key order.
                If _lastRowKey - _firstRowKey + 1 = _rowCount Then

                    ' the keys are contiguous => the position can be calculated
                    position = (rowKeyValue - _firstRowKey) * _rowSize

                    Return True

                End If

                ' set the boundaries of the search
                min = 0
                ' The binary search runs over row indices, not byte positions.
                max = _rowCount - 1

                ' narrow the position down until no more rows need to be checked
                Do While min <= max

                    ' In VB, / gives a Double, so Floor turns it back into the lower midpoint. For
                    ' example, min 0 and max 5 give 2.
                    mid = CInt(System.Math.Floor((max + min) / 2))

                    ' set the position of the stream to the key of the row
                    _stream.Seek(mid * _rowSize, SeekOrigin.Begin)

                    ' read the key of the row
                    checkValue = _stream.ReadInt32()

                    If rowKeyValue = checkValue Then
                        ' ReadInt32 has already moved past the 4-byte key, so stepping back gives
                        ' the start of the row.
                        position = _stream.Position - 4
                        Return True

                    ElseIf rowKeyValue > checkValue Then
                        min = mid + 1

                    Else
                        max = mid - 1

                    End If

                Loop

            End If

            ' the row was not found
            Return False

        End Function

        ' gets an enumerator to enumerate the values of a column
        Friend Overrides Function GetColumnCellEnumerator(ByVal column As ColumnBase) As IEnumerator(Of Cell)

            Return New MemoryStreamColumnCellEnumerator(column)

        End Function

        ' sets the value item of the cell
        Friend Overrides Sub CommitReferenceValueList(ByVal item As Cell, ByVal value As ReferenceValueList)
            ' for reference column only
            item.Row.Cells.Add(item.Column.Key, value)
        End Sub

        ' registers the columns that exist at the time
        Private Sub registerColumns()

            Dim c As ColumnBase

            For Each c In Me.Columns

                ' Referenced-by columns are not stored in the rows, so they get no slot.
                If c.ColumnType <> ColumnType.ReferencedBy Then

                    ' regular column -> reserve its place in the rows
                    RegisterColumn(c.KeyValue)

                End If

            Next

            Me.Columns.MakeReadOnly()

        End Sub

        ' the mapping of column keys to their indices in the rows
        Friend ReadOnly Property ColumnKeyToIndexMapping As Dictionary(Of Integer, Integer)
            Get
                Return _columnKeyToIndexMapping
            End Get
        End Property

        ' reserves the place of a column in the rows
        Friend Sub RegisterColumn(ByVal columnKeyValue As Integer)

            Dim index As Integer

            index = Me.ColumnKeyToIndexMapping.Count
            ' Dictionary.Add throws on a duplicate column key. Indices are handed out in
            ' registration order as 0..n-1.
            Me.ColumnKeyToIndexMapping.Add(columnKeyValue, index)
            _indexToColumnKeyMapping.Add(index, columnKeyValue)

            _rowSize += 4
            _columnCount += 1

        End Sub

        ' returns the index of the column in the rows, -1 if the column is not stored in the rows
        Friend Function GetColumnIndex(ByVal columnKeyValue As Integer) As Integer

            Dim columnPosition As Integer

            Dim columnIndex As Integer


            If _columnKeyToIndexMapping.TryGetValue(columnKeyValue, columnPosition) Then

                columnIndex = columnPosition
            Else
                ' column not found
                columnIndex = -1

            End If

            Return columnIndex

        End Function

        ' returns the key of the column at the given index
        Friend Function GetColumnKeyValue(ByVal index As Integer) As Integer
            Dim columnKeyValue As Integer
            ' For an unknown index, TryGetValue leaves the default, so 0 is returned.
            _indexToColumnKeyMapping.TryGetValue(index, columnKeyValue)
            Return columnKeyValue
        End Function


        ' create a new row
        Friend Function CreateNewRow() As Row
            Return CreateRow(-1)
        End Function

        ' create a new row and copy the actors and appearances of the given row to it
        Friend Function CopyRow(ByVal source As Row) As Row
            Dim ret_val As Row = CreateNewRow()

            ret_val.CopyActorsAndAppearancesFrom(source)
            Return ret_val
        End Function

        ' create a new row with the given actor
        Friend Function CreateRowWithActor(ByRef actorKey As Actor3DKey) As Row
            Dim ret_val As Row = CreateNewRow()

            CreateReferenceGeometry3DInternal(ret_val.KeyValue).AddActor(actorKey)

            Return ret_val
        End Function

        ' create a new row with the given key
        Friend Function CreateRow(ByVal rowKeyValue As Integer) As Row
            Dim ret_val As MemoryStreamRow
            ret_val = CType(AddRow(rowKeyValue), MemoryStreamRow)

            RegisterRowToReferencedByIndex(ret_val)

            Return ret_val
        End Function

        ' appends a new row with empty cells to the end of the row stream
        Friend Function AddRow(ByVal rowKeyValue As Integer) As Row

            Dim keyValue As Integer
            Dim position As Integer
            Dim index As Integer

            keyValue = Row.GetNextRowKey(rowKeyValue)

            ' Columns are registered only once, when the first row is added, and that row's key
            ' sets both fences.
            If _isFirstRow Then

                _isFirstRow = False

                ' reserve the places of the existing columns in the rows
                registerColumns()

                _firstRowKey = keyValue
                _lastRowKey = keyValue

            Else

                updateKeyRange(keyValue)

            End If

            ' Lookups and cell writes move the stream position, so seek to the end before
            ' appending.
            _stream.Seek(0, SeekOrigin.End)
            position = CInt(_stream.Position)

            ' write the key and mark all cells as empty
            _stream.WriteInt32(keyValue)

            For index = 0 To _columnCount - 1
                ' -1 marks an empty cell because 0 is a valid position in the value stream.
                _stream.WriteInt32(-1)
            Next

            ' increase the number of rows
            _rowCount += 1

            Return New MemoryStreamRow(Me, keyValue, position)
        End Function

        ' a value indicating whether the table contains a row with the given key
        Friend Function ContainsRow(ByVal rowKeyValue As Integer) As Boolean
            Dim position As Long
            Return TryGetRowPosition(rowKeyValue, position)
        End Function

        ' the first row of the table
        Friend ReadOnly Property FirstRow As Row
            Get
                ' The row at position 0 is taken to be the one with _firstRowKey, which holds
                ' while rows are in ascending key order.
                Return New MemoryStreamRow(Me, _firstRowKey, 0)
            End Get
        End Property

        ' gets the row with the given key, Nothing if it is not found
        Friend Function GetRow(ByVal rowKeyValue As Integer) As Row

            Dim result As Row
            Dim item As Row = Nothing

            If TryGetRow(rowKeyValue, item) Then
                result = item
            Else
                result = Nothing
            End If

            Return result

        End Function

        ' removes the row with the given key by copying the other rows to a new stream
        Friend Function RemoveRow(ByVal rowKeyValue As Integer) As Boolean

            Dim newStream As ContiguousMemoryStream
            Dim keptRowCount As Integer
            Dim keyValue As Integer
            Dim valueByteCount As Integer
            Dim buffer As Byte()
            Dim index As Integer

            valueByteCount = _rowSize - 4
            buffer = New Byte(valueByteCount - 1) {}
            newStream = New ContiguousMemoryStream

            _stream.Seek(0, SeekOrigin.Begin)

            keptRowCount = 0
            _firstRowKey = 0
            _lastRowKey = 0

            ' This rebuilds the row stream without the matching rows. The value stream is left
            ' alone, so the removed rows' value bytes stay in it.
            For index = 1 To _rowCount

                keyValue = _stream.ReadInt32()
                _stream.Read(buffer, 0, valueByteCount)

                If keyValue <> rowKeyValue Then
                    keptRowCount += 1
                    newStream.WriteInt32(keyValue)
                    newStream.Write(buffer, 0, valueByteCount)
                    If keptRowCount = 1 Then
                        _firstRowKey = keyValue
                        _lastRowKey = keyValue
                    Else
                        updateKeyRange(keyValue)
                    End If
                End If

            Next

            _stream = newStream
            Dim removed As Boolean = keptRowCount < _rowCount
            _rowCount = keptRowCount

            Return removed

        End Function

        ' clears the table
        Friend Sub Clear()

            ' Only the streams and fences are reset. The column mappings, _rowSize and the type
            ' names are kept, and _isFirstRow stays False, so the next AddRow does not register
            ' the columns again.
            reset()

        End Sub

        ' sets the value of the cell in the row at the given position
        Friend Function TrySetCell(ByVal rowPosition As Integer, ByVal item As Cell) As Boolean

            Dim column As ColumnBase
            Dim index As Integer

            column = item.Column

            If column.ColumnType = ColumnType.ReferencedBy Then
                ' the values of referenced by columns are not stored in the table
                Return False
            End If

            index = GetColumnIndex(column.KeyValue)

            ' The + 4 skips the row key, and index * 4 selects the column's slot. For example, a
            ' row at position 40 and column index 2 give offset 52.
            _stream.Seek(rowPosition + 4 + index * 4, SeekOrigin.Begin)

            WriteValue(item)

            Return True

        End Function

        ' writes the value of the cell at the current position of the row stream
        Friend Sub WriteValue(ByVal item As Cell)

            Dim valuePosition As Integer

            ' The slot is written at the row stream's current position, so callers must seek to
            ' the slot first. Values are append-only: overwriting a cell appends new bytes and
            ' leaves the old ones unreferenced.
            If item Is Nothing OrElse Not item.HasValue Then
                ' no value
                valuePosition = -1
            Else
                ' the value is appended to the end of the value stream
                _valueStream.Seek(0, SeekOrigin.End)
                valuePosition = CInt(_valueStream.Position)
            End If

            _stream.WriteInt32(valuePosition)

            If valuePosition <> -1 Then

                If item.Column.ColumnType = ColumnType.Mixed Then
                    item.Value.AppendToStream(_valueStream, True)
                Else
                    item.Value.AppendToStream(_valueStream, False)
                End If

            End If

            ' This also runs for empty or removed cells, and SetTypeName then keeps any type name
            ' already stored for the cell.
            SetTypeName(item)

        End Sub

        ' reads the cell of the given row and column
        Friend Function ReadCell(ByVal item As MemoryStreamRow, ByVal columnKeyValue As Integer) As Cell

            Dim result As Cell = Nothing
            Dim index As Integer
            Dim column As ColumnBase
            Dim references As ReferenceValueList
            Dim valuePosition As Integer

            index = GetColumnIndex(columnKeyValue)

            column = Me.Columns.ItemByKeyValue(columnKeyValue)

            If column Is Nothing Then
                Return Nothing
            End If

            ' Any column missing from the mapping is handled here as a referenced-by column.
            If index = -1 Then

                ' the column is not stored in the rows -> referenced by column
                references = item.ReferencedBy(DirectCast(column, ReferencedByColumn))
                result = New Cell(references, item, column)

            Else

                ' This uses the same slot offset as TrySetCell: the row start, plus 4 for the key,
                ' plus 4 per column index.
                _stream.Seek(item.Position + 4 + index * 4, SeekOrigin.Begin)
                valuePosition = _stream.ReadInt32()

                If valuePosition <> -1 Then
                    ' The reader is bound to _valueStream, so seeking its base stream places it at
                    ' the stored value.
                    _reader.BaseStream.Seek(valuePosition, SeekOrigin.Begin)
                    result = Global.DataCubeCellReading.CellReader.ReadCell(_reader, item, column, False)
                Else
                    ' no value
                    result = New Cell(item, column)
                End If

            End If

            LoadTypeName(result)

            Return result

        End Function

        ' removes the value of the cell in the row at the given position
        ' returns true if the operation was successful; false if not
        Friend Function TryRemoveCell(ByVal rowPosition As Integer, ByVal item As Cell) As Boolean

            Dim index As Integer

            If item.Column.ColumnType = ColumnType.ReferencedBy Then
                ' the values of referenced by columns are not stored in the table
                Return False
            End If

            index = GetColumnIndex(item.Column.KeyValue)

            _stream.Seek(rowPosition + 4 + index * 4, SeekOrigin.Begin)

            WriteValue(Nothing)

            Return True

        End Function

        ' a value indicating whether a type name is stored for the cell with the given key
        Friend ReadOnly Property HasTypeName(ByVal key As CellKey) As Boolean
            Get
                Return _typeNames.ContainsKey(key)
            End Get
        End Property

        ' stores the type name of the cell
        Friend Sub SetTypeName(ByVal item As Cell)

            If item Is Nothing Then
                Return
            End If

            If Not item.HasTypeName Then
                Return
            End If

            ' The last type name set for a cell key wins.
            If Not _typeNames.ContainsKey(item.Key) Then
                _typeNames.Add(item.Key, item.TypeName)
            Else
                _typeNames(item.Key) = item.TypeName
            End If

        End Sub

        ' loads the stored type name of the cell
        Friend Sub LoadTypeName(ByVal item As Cell)

            Dim typeName As String = Nothing

            If _typeNames.TryGetValue(item.Key, typeName) Then
                item.SetTypeName(typeName)
            End If

        End Sub

        ' the stream of the rows
        Friend ReadOnly Property RowStream As ContiguousMemoryStream
            Get
                Return _stream
            End Get
        End Property

        ' the number of rows
        Friend ReadOnly Property RowCount As Integer
            Get
                Return _rowCount
            End Get
        End Property

        ' the row stream (each row's key and value slots), which the row enumerator walks
        Friend Function GetDataBuffer() As ContiguousMemoryStream
            Return _stream
        End Function

        ' the size of one row (in number of bytes)
        Friend ReadOnly Property RowSize As Integer
            Get
                Return _rowSize
            End Get
        End Property

        ' extends the range of the keys with the given key
        Private Sub updateKeyRange(ByVal keyValue As Integer)

            If _firstRowKey > keyValue Then
                _firstRowKey = keyValue
            End If

            If keyValue > _lastRowKey Then
                _lastRowKey = keyValue
            End If

        End Sub

        ' releases the unused capacity of the streams, returns the number of bytes released
        Public Overrides Function Optimize() As Long

            ' The result is the total capacity before minus the total after. For example, 4096 +
            ' 8192 before and 3000 + 6000 after release 3296 bytes.
            Dim capacityBefore As Long = _stream.Capacity + _valueStream.Capacity
            Dim capacityAfter As Long
            Dim optimized As ContiguousMemoryStream

            If _stream.Capacity <> _stream.Length Then
                optimized = New ContiguousMemoryStream
                optimized.Write(_stream.ToArray(), 0, CInt(_stream.Length))
                ' The contents are copied from offset 0, so row positions and value positions stay
                ' valid in the new stream.
                optimized.Seek(0, SeekOrigin.Begin)
                _stream.Dispose()
                _stream = Nothing
                _stream = optimized
            End If

            If _valueStream.Capacity <> _valueStream.Length Then
                optimized = New ContiguousMemoryStream
                optimized.Write(_valueStream.ToArray(), 0, CInt(_valueStream.Length))
                optimized.Seek(0, SeekOrigin.Begin)
                _reader.Dispose()
                _reader = Nothing
                _valueStream = Nothing
                _valueStream = optimized
                ' The old reader is bound to the released stream, so a new one must be created or
                ' ReadCell would read from the wrong stream.
                _reader = New BinaryReader(_valueStream)
            End If

            capacityAfter = _stream.Capacity + _valueStream.Capacity

            Return capacityBefore - capacityAfter

        End Function

        Public Shadows Sub Dispose()

            ' Shadows means a call made through a Table reference runs the base Dispose instead of
            ' this one.
            If Not IsDisposed Then
                _stream.Dispose()
                _stream = Nothing
                _valueStream.Dispose()
                _valueStream = Nothing
                _columnKeyToIndexMapping = Nothing
                _indexToColumnKeyMapping = Nothing
                _typeNames = Nothing
                MyBase.Dispose()
            End If

        End Sub

        Friend Overrides Sub DisposeCopy()
            MyBase.DisposeCopy()
        End Sub

    End Class

End Namespace
