Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports System.IO

Namespace DataModel

    ''' <summary>
    ''' Represents a single row in the data model. The rows are write-once archive structures and are written sequentially.
    ''' </summary>
    Public NotInheritable Class WriteOnceRow
        Inherits StreamRow

        ''' <summary>
        ''' Holds the number of physical (written) values or cells in this row
        ''' </summary>
        Private physicalValuesCount As Integer

        ''' <summary>
        ''' Holds the flag that identifies a row that was already written
        ''' </summary>
        Private isDirtyValue As Boolean

        ''' <summary>
        ''' Gets the writer of the table
        ''' </summary>
        Private ReadOnly Property WriteStream As BinaryWriter
            Get
                Return CType(Me.Table, WriteOnceTable).GetWriter()
            End Get
        End Property

        ''' <summary>
        ''' Method that returns the writer positioned at the written data of a cell
        ''' </summary>
        ''' <param name="columnKeyValue"></param>
        Private Function GetCellDataWriter(columnKeyValue As Integer) As BinaryWriter

            ' Define needed variables
            Dim columnIndex As Integer
            Dim cellDataOffset As Integer
            Dim position As Long
            Dim reader As BinaryReader

            ' Get the index of the column
            columnIndex = CType(Me.Table, WriteOnceTable).GetColumnIndex(columnKeyValue)

            If columnIndex = -1 Then

                Return Nothing

            End If

            ' Read the offset of the cell data
            reader = Me.GetReaderAtCellInfoStart(columnKeyValue)
            cellDataOffset = reader.ReadInt32()

            ' An offset of zero or less means no cell data was written, because an empty cell
            ' stores 0 in its slot, so no writer is returned.
            If cellDataOffset <= 0 Then

                Return Nothing

            End If

            ' Seek to the cell data
            position = Me.GetAbsoluteStartPositionOfCellDataForCurrentBatch() + cellDataOffset
            Me.WriteStream.BaseStream.Seek(position, SeekOrigin.Begin)

            Return Me.WriteStream

        End Function

        ''' <summary>
        ''' Method that identifies a row that was already written
        ''' </summary>
        Friend Function GetDirty() As Boolean

            Return Me.isDirtyValue

        End Function

        ''' <summary>
        ''' Method that marks a row as already written
        ''' </summary>
        ''' <param name="value"></param>
        Friend Sub SetDirty(value As Boolean)

            Me.isDirtyValue = value

        End Sub

        ''' <summary>
        ''' Method that identifies the column of the next value to write
        ''' </summary>
        ''' <param name="columnKeyValue"></param>
        Friend Function MatchesCurrentColumn(columnKeyValue As Integer) As Boolean

            ' Check if we are at the next cell value to write
            Return (CType(Me.Table, WriteOnceTable).GetColumnIndex(columnKeyValue) = Me.physicalValuesCount)

        End Function

        ''' <summary>
        ''' Method that writes a cell
        ''' </summary>
        ''' <param name="cellToWrite"></param>
        Friend Sub WriteCell(cellToWrite As Cell)

            ' Define needed variables
            Dim writer As BinaryWriter
            Dim cellValue As CellValueBase
            Dim startPosition As Long
            Dim cellDataOffset As Long
            Dim reference As ReferenceValue

            ' Get the writer of the table
            writer = Me.WriteStream

            ' Remember where the cell data starts
            startPosition = writer.BaseStream.Position
            ' Offsets are relative to the batch's cell data start, and the cell info table of
            ' 4-byte slots sits at that same start. For example, with a base of 1000 and the
            ' stream at 1040, the offset is 40, and the third cell's slot (count 2) is at 1008.
            cellDataOffset = startPosition - Me.GetAbsoluteStartPositionOfCellDataForCurrentBatch()

            ' A row that was already written gets a new column
            If Me.GetDirty() Then

                ' For a row that was already written, the column is appended to the table before
                ' this cell's slot is written.
                CType(Me.Table, WriteOnceTable).AppendColumn(cellToWrite.Column.GetKeyValue())

            End If

            ' Seek to the offset of the cell in the cell info table
            writer.BaseStream.Seek(Me.GetAbsoluteStartPositionOfCellDataForCurrentBatch() + (Me.physicalValuesCount * 4), SeekOrigin.Begin)

            ' Add the actually written values count with 1, because we are adding a value
            Me.physicalValuesCount += 1

            If cellToWrite Is Nothing Then

                ' Write an empty cell
                writer.Write(0)
                writer.BaseStream.Seek(startPosition, SeekOrigin.Begin)
                Return

            End If

            If cellToWrite.Status <> CellStatus.Available Then

                ' Write the status instead of the offset
                writer.Write(CInt(cellToWrite.Status))
                ' A status code takes the place of the offset, and no cell data is written for
                ' this cell.
                writer.BaseStream.Seek(startPosition, SeekOrigin.Begin)
                Return

            End If

            ' Write the offset of the cell data and return to the cell data
            writer.Write(CInt(cellDataOffset))
            ' The value is written where the stream stood before the slot was patched, so cell
            ' data keeps growing sequentially after each cell.
            writer.BaseStream.Seek(startPosition, SeekOrigin.Begin)

            '
            ' Write the data type if the column is of mixed type
            '
            If cellToWrite.Column.ColumnType = ColumnType.Mixed Then

                ' Mixed columns store a type code before every value, because a reader cannot
                ' otherwise tell how to decode the bytes that follow.
                writer.Write(CInt(cellToWrite.Value.DataType))

            End If

            ' Get the cell value to write
            cellValue = cellToWrite.Value

            '
            ' Write the value based on the type
            '
            If TypeOf cellValue Is StringValue Then

                ' Write the string index
                writer.Write(CType(cellValue, StringValue).Index)

            ElseIf TypeOf cellValue Is StringValueList Then

                ' Every list is written as an Int32 item count followed by its items.
                writer.Write(CType(cellValue, StringValueList).Items.Count)

                For Each stringItem As String In CType(cellValue, StringValueList).Items
                    ' BinaryWriter writes each string with a length prefix, so list items are
                    ' stored inline, while a single StringValue stores only its index.
                    writer.Write(stringItem)
                Next

            ElseIf TypeOf cellValue Is DoubleValue Then

                writer.Write(CType(cellValue, DoubleValue).Value)

            ElseIf TypeOf cellValue Is DoubleValueList Then

                writer.Write(CType(cellValue, DoubleValueList).Items.Count)

                For Each doubleItem As Double In CType(cellValue, DoubleValueList).Items
                    writer.Write(doubleItem)
                Next

            ElseIf TypeOf cellValue Is IntegerValue Then

                writer.Write(CType(cellValue, IntegerValue).Value)

            ElseIf TypeOf cellValue Is IntegerValueList Then

                writer.Write(CType(cellValue, IntegerValueList).Items.Count)

                For Each integerItem As Integer In CType(cellValue, IntegerValueList).Items
                    writer.Write(integerItem)
                Next

            ElseIf TypeOf cellValue Is MeasureValue Then

                writer.Write(CType(cellValue, MeasureValue).Value)

            ElseIf TypeOf cellValue Is MeasureValueList Then

                writer.Write(CType(cellValue, MeasureValueList).Items.Count)

                For Each measureItem As MeasureValue In CType(cellValue, MeasureValueList).Items
                    writer.Write(measureItem.Value)
                Next

            ElseIf TypeOf cellValue Is LogicalValue Then

                ' Logical values are stored as a four-byte Int32. Booleans below are stored as one
                ' byte.
                writer.Write(CInt(CType(cellValue, LogicalValue).Value))

            ElseIf TypeOf cellValue Is LogicalValueList Then

                writer.Write(CType(cellValue, LogicalValueList).Items.Count)

                For Each logicalItem As LogicalValue In CType(cellValue, LogicalValueList).Items
                    writer.Write(CInt(logicalItem.Value))
                Next

            ElseIf TypeOf cellValue Is BooleanValue Then

                ' BinaryWriter writes a Boolean as a single byte.
                writer.Write(CType(cellValue, BooleanValue).Value)

            ElseIf TypeOf cellValue Is BooleanValueList Then

                writer.Write(CType(cellValue, BooleanValueList).Items.Count)

                For Each booleanItem As Boolean In CType(cellValue, BooleanValueList).Items
                    writer.Write(booleanItem)
                Next

            ElseIf TypeOf cellValue Is ReferenceValue Then

                ' Add a reference
                reference = CType(cellValue, ReferenceValue)

                ' Write the key values
                writer.Write(reference.TableKey.Value)
                writer.Write(reference.RowKey.Value)

            ElseIf TypeOf cellValue Is ReferenceValueList Then

                writer.Write(CType(cellValue, ReferenceValueList).Count)

                For Each reference In CType(cellValue, ReferenceValueList)
                    writer.Write(reference.TableKey.Value)
                    writer.Write(reference.RowKey.Value)
                Next

            End If

            '
            ' Write the celltype if it is a genus specific type
            '
            If String.IsNullOrEmpty(cellToWrite.TypeName) = False Then

                CType(Me.Table, WriteOnceTable).WriteTypedCell(cellToWrite)

            End If

            ' This runs only after a value was written. Empty and status cells return before
            ' reaching it.
            cellToWrite.Column.Reset()

        End Sub

        ''' <summary>
        ''' Method that writes an empty value of a column
        ''' </summary>
        ''' <param name="columnKeyValue"></param>
        ''' <param name="isList"></param>
        ''' <param name="count"></param>
        Friend Sub WriteColumnValue(columnKeyValue As Integer, isList As Boolean, count As Integer)

            ' Define needed variables
            Dim writer As BinaryWriter
            Dim startPosition As Long
            Dim cellDataOffset As Long

            ' Get the writer of the table
            writer = Me.WriteStream

            ' Remember where the cell data starts
            startPosition = writer.BaseStream.Position
            cellDataOffset = startPosition - Me.GetAbsoluteStartPositionOfCellDataForCurrentBatch()

            ' A row that was already written gets a new column
            If Me.GetDirty() Then

                CType(Me.Table, WriteOnceTable).AppendColumn(columnKeyValue)

            End If

            ' Seek to the offset of the cell in the cell info table
            writer.BaseStream.Seek(Me.GetAbsoluteStartPositionOfCellDataForCurrentBatch() + (Me.physicalValuesCount * 4), SeekOrigin.Begin)

            ' Add the actually written values count with 1, because we are adding a value
            Me.physicalValuesCount += 1

            ' Write the offset of the cell data and return to the cell data
            writer.Write(CInt(cellDataOffset))
            writer.BaseStream.Seek(startPosition, SeekOrigin.Begin)

            ' Only lists get a leading count, matching the Int32 count that WriteReferenceList
            ' reads back before the pairs. A single reference is passed with a count of 1 and gets
            ' no prefix.
            If isList Then

                writer.Write(count)

            End If

            ' Reserves a pair of -1 placeholders per reference. WriteReference and
            ' WriteReferenceList later overwrite these pairs in place without moving the stream
            ' end.
            For index As Integer = 1 To count
                writer.Write(-1)
                writer.Write(-1)
            Next

        End Sub

        ''' <summary>
        ''' Method that writes a reference into an already written cell
        ''' </summary>
        ''' <param name="columnKeyValue"></param>
        ''' <param name="value"></param>
        Friend Sub WriteReference(columnKeyValue As Integer, value As ReferenceValue)

            ' Define needed variables
            Dim referencedTable As Table
            Dim writer As BinaryWriter
            Dim endPosition As Long

            referencedTable = Nothing

            ' Remember the end of the written data
            endPosition = Me.WriteStream.BaseStream.Position

            ' Get the writer at the cell data
            writer = Me.GetCellDataWriter(columnKeyValue)

            If writer Is Nothing Then

                ' This is reached when the column is not in the table, or when its cell was
                ' written empty or with a status instead of data.
                Throw New ArgumentException("Setting references at row level is disabled. Use the cell entry to set references.")

            End If

            ' Write the reference
            writer.Write(value.GetTableId())
            writer.Write(value.GetRowId())
            writer.BaseStream.Seek(endPosition, SeekOrigin.Begin)

            ' Add the reference to the model
            Me.Model.AddReference(value.GetTableId(), value.GetRowId(), Me.Table.GetTableId(), columnKeyValue, Me.GetRowId(), referencedTable)

        End Sub

        ''' <summary>
        ''' Method that writes a reference list into an already written cell
        ''' </summary>
        ''' <param name="columnKeyValue"></param>
        ''' <param name="value"></param>
        Friend Sub WriteReferenceList(columnKeyValue As Integer, value As ReferenceValueList)

            ' Define needed variables
            Dim reader As BinaryReader
            Dim writtenCount As Integer
            Dim reference As ReferenceValue
            Dim referencingTable As Integer
            Dim referencingRow As Integer
            Dim referencedTable As Table
            Dim writer As BinaryWriter
            Dim endPosition As Long

            referencedTable = Nothing

            ' Remember the end of the written data
            endPosition = Me.WriteStream.BaseStream.Position

            ' Read the count of the written references
            reader = Me.GetReaderAtCellDataStart(columnKeyValue)
            writtenCount = reader.ReadInt32()

            ' The overwrite must fit exactly into the pairs reserved when the cell was first
            ' written. A different count would run past the cell or leave placeholders behind.
            If writtenCount <> value.Count Then

                Throw New ArgumentException("The reference list does not match the written cell.")

            End If

            ' Seek to the written references
            writer = Me.WriteStream
            ' Skips the count just read, so the writer starts at the first reserved pair.
            writer.BaseStream.Seek(reader.BaseStream.Position, SeekOrigin.Begin)

            referencingTable = Me.Table.GetTableId()
            referencingRow = Me.GetRowId()

            For Each reference In value

                ' Write the reference
                writer.Write(reference.GetTableId())
                writer.Write(reference.GetRowId())

                ' Add the reference to the model
                Me.Model.AddReference(reference.GetTableId(), reference.GetRowId(), referencingTable, columnKeyValue, referencingRow, referencedTable)

            Next

            writer.BaseStream.Seek(endPosition, SeekOrigin.Begin)

        End Sub

        ''' <summary>
        ''' Gets the cells of the row
        ''' </summary>
        Public Overrides ReadOnly Property Cells As RowCellCollection
            Get
                ' A new collection is created on every access.
                Return New WriteOnceRowCellCollection(Me)
            End Get
        End Property

    End Class

End Namespace
