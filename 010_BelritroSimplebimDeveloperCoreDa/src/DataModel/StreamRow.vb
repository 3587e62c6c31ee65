Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' StreamRow instances are read from the streamed data connection. They contain
    ''' information indexing their data cells in the stream.
    ''' </summary>
    Public MustInherit Class StreamRow
        Inherits Row

        ''' <summary>
        ''' The number of bytes in an index entry.
        ''' </summary>
        Protected Const LengthOfIndexEntry As Integer = 4

        ''' <summary>
        ''' The start position of this row in the stream.
        ''' </summary>
        Private _rowStart As Long

        ''' <summary>
        ''' Gets the reader of this row.
        ''' </summary>
        Protected ReadOnly Property Reader As BinaryReader
            Get
                ' All rows of the table share this one reader, so its position is whatever the
                ' last read left. Every read must seek first.
                Return DirectCast(DirectCast(Me.Table, StreamTable).ContentStream, BinaryReader)
            End Get
        End Property

        ''' <summary>
        ''' Rewinds the stream (seeks back) to the start of this row in the stream and
        ''' gets the reader.
        ''' </summary>
        ''' <returns>The reading BinaryReader at the start of the row.</returns>
        Protected Function GetReaderAtRowStart() As BinaryReader
            Dim reader As BinaryReader = Me.Reader
            reader.BaseStream.Seek(_rowStart, SeekOrigin.Begin)
            Return reader
        End Function

        ''' <summary>
        ''' Rewinds the stream (seeks back) to the index entry of the specified cell in the
        ''' stream and gets the reader.
        ''' </summary>
        ''' <param name="columnKeyValue">The column of the cell.</param>
        ''' <returns>
        ''' The reading BinaryReader at the index entry of the cell, or Nothing
        ''' if the column is not stored in the stream.
        ''' </returns>
        Protected Function GetReaderAtCellInfoStart(columnKeyValue As Integer) As BinaryReader
            Dim columnIndex As Integer = DirectCast(Me.Table, StreamTable).GetColumnIndex(columnKeyValue)
            If columnIndex = -1 Then
                Return Nothing
            End If

            Dim reader As BinaryReader = Me.Reader
            ' The row starts with an index table holding one 4-byte entry per stored column, in
            ' the table's column index order. For example, a row starting at 1000 puts column
            ' index 3 at 1000 + 3 * 4 = 1012.
            Dim indexTablePosition As Long = _rowStart + columnIndex * LengthOfIndexEntry
            reader.BaseStream.Seek(indexTablePosition, SeekOrigin.Begin)
            Return reader
        End Function

        ''' <summary>
        ''' Rewinds the stream (seeks back) to the start of the data for the specified
        ''' cell.
        ''' </summary>
        ''' <param name="columnKeyValue">The column of the cell.</param>
        ''' <returns>
        ''' The cell data reading BinaryReader positioned at the start
        ''' of the cell data.
        ''' </returns>
        Protected Function GetReaderAtCellDataStart(columnKeyValue As Integer) As BinaryReader
            Dim output As BinaryReader = Me.GetReaderAtCellInfoStart(columnKeyValue)
            If output Is Nothing Then
                Return Nothing
            End If
            ' The index entry holds the offset of the cell data from the row start, not an
            ' absolute position. An offset of 40 in a row starting at 1000 puts the data at 1040.
            Dim cellDataOffset As Integer = Me.Reader.ReadInt32()
            Dim cellDataPosition As Long = _rowStart + cellDataOffset
            output.BaseStream.Seek(cellDataPosition, SeekOrigin.Begin)
            Return output
        End Function

        ''' <summary>
        ''' Gets the start position of this row in the stream.
        ''' </summary>
        Friend ReadOnly Property RowStart As Long
            Get
                Return _rowStart
            End Get
        End Property

        ''' <summary>
        ''' Checks whether the specified cell holds data.
        ''' </summary>
        ''' <param name="columnKeyValue">The column of the cell.</param>
        ''' <returns>True if the cell holds data.</returns>
        Friend Function HasCellData(columnKeyValue As Integer) As Boolean
            Dim column As ColumnBase = Me.Table.Columns.GetColumn(columnKeyValue)
            If column Is Nothing Then
                Return False
            End If

            ' ReferencedBy cells have no entry in the stream. They are computed from the
            ' referencing rows, so they are read through the row's indexer.
            If column.ColumnType = ColumnType.ReferencedBy Then
                Dim value As ReferenceValueList = DirectCast(Me(DirectCast(column, ReferencedByColumn)), ReferenceValueList)
                Return value.Count > 0
            End If

            Dim reader As BinaryReader = Me.GetReaderAtCellInfoStart(columnKeyValue)
            If reader Is Nothing Then
                Return False
            End If
            Dim cellDataOffset As Integer = reader.ReadInt32()
            ' Any nonzero entry returns True, including a negative entry that holds a status
            ' rather than an offset.
            Return cellDataOffset <> 0
        End Function

        ''' <summary>
        ''' Reads the specified cell from the stream.
        ''' </summary>
        ''' <param name="columnKeyValue">The column of the cell.</param>
        ''' <returns>The cell.</returns>
        Friend Function GetCell(columnKeyValue As Integer) As Cell
            Dim output As Cell = Nothing
            Dim column As ColumnBase = Me.Table.Columns.GetColumn(columnKeyValue)
            If column Is Nothing Then
                ' A column unknown to the table gives an empty cell with neither status nor
                ' column.
                Return New Cell(Me)
            End If

            If column.ColumnType = ColumnType.ReferencedBy Then
                Dim referencedBy As ReferenceValueList = DirectCast(Me(DirectCast(column, ReferencedByColumn)), ReferenceValueList)
                Return New Cell(referencedBy, Me, column)
            End If

            Dim reader As BinaryReader = Me.GetReaderAtCellInfoStart(columnKeyValue)
            If reader Is Nothing Then
                output = New Cell(CellStatus.Unavailable, Me, column)
                Return output
            End If

            Dim cellDataOffset As Integer = reader.ReadInt32()
            ' An offset of 0 marks a stored column that holds no data for this row.
            If cellDataOffset = 0 Then
                output = New Cell(CellStatus.Unavailable, Me, column)
                Return output
            End If

            ' Positive offsets always point past the index table, so the sign alone separates data
            ' from status.
            If cellDataOffset < 0 Then
                ' A negative offset holds the status of the cell.
                Dim status As CellStatus = CType(cellDataOffset, CellStatus)
                output = New Cell(status, Me, column)
                Return output
            End If

            reader.BaseStream.Seek(_rowStart + cellDataOffset, SeekOrigin.Begin)

            Dim valueType As ColumnType = column.ColumnType
            If valueType = ColumnType.Mixed Then
                ' A Mixed column stores a 4-byte type tag before the value. For lists the tag
                ' comes before the value count.
                valueType = CType(reader.ReadInt32(), ColumnType)
            End If

            Select Case column.AggregationType
                Case AggregationType.Single
                    Select Case valueType
                        Case ColumnType.Boolean
                            output = New Cell(New BooleanValue(reader.ReadBoolean()), Me, column)
                        Case ColumnType.Integer
                            output = New Cell(New IntegerValue(reader.ReadInt32()), Me, column)
                        Case ColumnType.MeasureValue
                            output = New Cell(New MeasureValue(reader.ReadDouble()), Me, column)
                        Case ColumnType.Logical
                            output = New Cell(New LogicalValue(CType(reader.ReadInt32(), LogicalType)), Me, column)
                        Case ColumnType.String
                            Dim stringIndex As Integer = reader.ReadInt32()
                            ' A single string is stored as a 4-byte index into the cube's shared
                            ' string store. An index the store does not resolve makes the cell
                            ' Failed instead of throwing.
                            Dim storedString As StringValue = DirectCast(Me.Table.Cube.ValueStore.StringValues.GetValue(stringIndex), StringValue)
                            If storedString Is Nothing Then
                                output = New Cell(CellStatus.Failed, Me, column)
                            Else
                                output = New Cell(storedString, Me, column)
                            End If
                        Case ColumnType.Reference
                            ' A reference takes 8 bytes: the table key comes first, then the row
                            ' key.
                            Dim referencedTable As New TableKey(reader.ReadInt32())
                            Dim referencedRow As New RowKey(reader.ReadInt32())
                            output = New Cell(New ReferenceValue(referencedTable, referencedRow), Me, column)
                        Case ColumnType.Double
                            output = New Cell(New DoubleValue(reader.ReadDouble()), Me, column)
                    End Select

                Case AggregationType.List
                    ' A list starts with a 4-byte value count. The values follow back to back, so
                    ' each read must consume exactly one item's bytes.
                    Dim valueCount As Integer = reader.ReadInt32()
                    Select Case valueType
                        Case ColumnType.Logical
                            Dim logicalValues As New LogicalValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                logicalValues.AddItem(New LogicalValue(CType(reader.ReadInt32(), LogicalType)))
                            Next
                            output = New Cell(logicalValues, Me, column)
                        Case ColumnType.String
                            Dim stringValues As New StringValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                ' List strings are stored inline as length-prefixed strings, not
                                ' as indexes into the string store.
                                stringValues.AddItem(reader.ReadString())
                            Next
                            output = New Cell(stringValues, Me, column)
                        Case ColumnType.Boolean
                            Dim booleanValues As New BooleanValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                booleanValues.AddItem(reader.ReadBoolean())
                            Next
                            output = New Cell(booleanValues, Me, column)
                        Case ColumnType.Integer
                            Dim integerValues As New IntegerValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                integerValues.AddItem(reader.ReadInt32())
                            Next
                            output = New Cell(integerValues, Me, column)
                        Case ColumnType.Reference
                            Dim referenceValues As New ReferenceValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                Dim referencedTable As New TableKey(reader.ReadInt32())
                                Dim referencedRow As New RowKey(reader.ReadInt32())
                                referenceValues.Add(New ReferenceValue(referencedTable, referencedRow))
                            Next
                            ' The reference list is marked read-only because the stream copy is
                            ' what it reflects.
                            referenceValues.SetReadOnly(True)
                            output = New Cell(referenceValues, Me, column)
                        Case ColumnType.Double
                            Dim doubleValues As New DoubleValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                doubleValues.AddItem(reader.ReadDouble())
                            Next
                            output = New Cell(doubleValues, Me, column)
                        Case ColumnType.MeasureValue
                            Dim measureValues As New MeasureValueList(valueCount)
                            For index As Integer = 1 To valueCount
                                measureValues.AddItem(New MeasureValue(reader.ReadDouble()))
                            Next
                            output = New Cell(measureValues, Me, column)
                    End Select
            End Select

            ' Only cells decoded from data are cached. Missing, unavailable, status and
            ' ReferencedBy cells are built again on each call.
            DirectCast(Me.Table, StreamTable).CacheCell(output)
            Return output
        End Function

        ''' <summary>
        ''' Gets the number of cells in this row that hold data.
        ''' </summary>
        Friend ReadOnly Property CellCount As Integer
            Get
                Dim cellDataOffset As Integer = 0
                ' The entries are read one after another from the row start. This relies on the
                ' index table listing the stored columns in the same order as Table.Columns, with
                ' ReferencedBy columns left out.
                Me.GetReaderAtRowStart()
                Dim count As Integer = 0
                For Each column As ColumnBase In Me.Table.Columns
                    If TypeOf column Is ReferencedByColumn Then
                        ' A ReferencedBy column always counts, even when no row references this
                        ' one.
                        count += 1
                    Else
                        cellDataOffset = Me.Reader.ReadInt32()
                        ' Unlike HasCellData, negative status entries are not counted here.
                        If cellDataOffset > 0 Then
                            count += 1
                        End If
                    End If
                Next
                Return count
            End Get
        End Property

    End Class
End Namespace
