Imports System.IO

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel


Namespace Serialization

    ''' <summary>
    ''' Rebuilds cube cells and cell values from their binary form. DeserializeCell reads one cell
    ''' for a known row and column from a BinaryReader. For Mixed columns, a leading tag byte gives
    ''' each cell's own type. For all other columns, the column's type and aggregation fix the
    ''' layout. DeserializeCellValue reads a bare value from a StreamSectionReader when the caller
    ''' supplies the type and aggregation, and builds no Cell. Both use the same layouts: scalars as
    ''' raw primitives, references as two Int32 indexes, and lists prefixed by an Int32 count. The
    ''' caller must place the reader at the start of a cell, and each call consumes that cell's
    ''' bytes so the next cell follows directly.
    ''' </summary>
    Friend Class CubeBinaryReader

        ''' <summary>
        ''' Private so the class cannot be instantiated; every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub


        ''' <summary>
        ''' Reads an Int32 count prefix and rejects it if it cannot fit the data that follows. On a
        ''' seekable stream, the count may not exceed the bytes remaining, which assumes each item
        ''' takes at least one byte. For example, with length 100, position 96 and a count of 10,
        ''' the check finds 10 &gt; 4 and throws. On a non-seekable stream, only the negative check
        ''' applies.
        ''' </summary>
        Private Shared Function ReadItemCount(ByVal reader As BinaryReader) As Integer
            Dim itemCount As Integer

            itemCount = reader.ReadInt32()

            If itemCount < 0 Then
                Throw New InvalidDataException("Invalid item count.")
            End If

            ' AndAlso reads Length and Position only when CanSeek is true, because non-seekable
            ' streams throw NotSupportedException for those members.
            If reader.BaseStream.CanSeek AndAlso itemCount > reader.BaseStream.Length - reader.BaseStream.Position Then
                Throw New InvalidDataException("Invalid item count.")
            End If

            Return itemCount
        End Function


        ''' <summary>
        ''' Works in two stages: it first settles the effective type and aggregation, then reads the
        ''' payload in that layout. It returns Nothing for ReferencedBy, Unknown and combinations no
        ''' branch handles, such as a Binary list. ignoreRemovedItems matters only for reference
        ''' lists.
        ''' </summary>
        Friend Shared Function DeserializeCell(ByVal reader As BinaryReader, ByVal currentRow As Row, ByVal currentColumn As ColumnBase, ByVal ignoreRemovedItems As Boolean) As Cell
            Dim currentCell As Cell
            Dim currentColumnType As Columns.ColumnType
            Dim currentAggregationType As AggregationType
            Dim storedCellType As SerializedCellType
            Dim sourceColumnIndex As Integer
            Dim sourceCellIndex As Integer

            ' Stays Nothing unless a branch below builds a cell, and that Nothing is what the
            ' method returns for unhandled kinds.
            currentCell = Nothing

            ' Cells in a Mixed column can hold different kinds, so each one carries a one-byte tag
            ' ahead of its payload.
            If currentColumn.ColumnType = Columns.ColumnType.Mixed Then

                ' CType does not validate the byte, so an unrecognised value lands in Case Else
                ' rather than raising an error.
                storedCellType = CType(reader.ReadByte(), SerializedCellType)

                Select Case storedCellType

                    Case SerializedCellType.BooleanValue
                        currentColumnType = Columns.ColumnType.Boolean
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.BooleanList
                        currentColumnType = Columns.ColumnType.Boolean
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.DoubleValue
                        currentColumnType = Columns.ColumnType.Double
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.DoubleList
                        currentColumnType = Columns.ColumnType.Double
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.IntegerValue
                        currentColumnType = Columns.ColumnType.Integer
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.IntegerList
                        currentColumnType = Columns.ColumnType.Integer
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.MeasureValue
                        currentColumnType = Columns.ColumnType.MeasureValue
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.MeasureValueList
                        currentColumnType = Columns.ColumnType.MeasureValue
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.ReferenceValue
                        currentColumnType = Columns.ColumnType.Reference
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.ReferenceList
                        currentColumnType = Columns.ColumnType.Reference
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.StringValue
                        currentColumnType = Columns.ColumnType.String
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.StringList
                        currentColumnType = Columns.ColumnType.String
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.LogicalValue
                        currentColumnType = Columns.ColumnType.Logical
                        currentAggregationType = AggregationType.Single

                    Case SerializedCellType.LogicalList
                        currentColumnType = Columns.ColumnType.Logical
                        currentAggregationType = AggregationType.List

                    Case SerializedCellType.BinaryValue
                        currentColumnType = Columns.ColumnType.Binary
                        currentAggregationType = AggregationType.Single

                    ' Unknown matches no case in the payload Select below, so no payload bytes are
                    ' read and the method returns Nothing after consuming only the tag.
                    Case Else
                        currentColumnType = Columns.ColumnType.Unknown
                        currentAggregationType = AggregationType.Unknown

                End Select

            Else
                ' No tag byte is stored here; the column metadata alone decides how many bytes the
                ' cell takes.
                currentColumnType = currentColumn.ColumnType
                currentAggregationType = currentColumn.AggregationType
            End If

            ' A List aggregation means a count prefix comes before the items; Single means the
            ' payload starts at once.
            Select Case currentAggregationType

                Case AggregationType.Single

                    Select Case currentColumnType

                        Case Columns.ColumnType.Boolean
                            currentCell = New Cell(New CellValues.BooleanValue(reader.ReadBoolean()), currentRow, currentColumn)

                        Case Columns.ColumnType.Reference

                            ' The two indexes must be read in this order, source column first and
                            ' then source cell, each as 4 bytes.
                            sourceColumnIndex = reader.ReadInt32()
                            sourceCellIndex = reader.ReadInt32()

                            currentCell = New Cell(New CellValues.ReferenceValue(sourceColumnIndex, sourceCellIndex), currentRow, currentColumn)

                        ' Nothing is stored for this type, so no bytes are read and the result
                        ' stays Nothing.
                        Case Columns.ColumnType.ReferencedBy

                        Case Columns.ColumnType.Double
                            currentCell = New Cell(New CellValues.DoubleValue(reader.ReadDouble()), currentRow, currentColumn)

                        Case Columns.ColumnType.Integer
                            currentCell = New Cell(New CellValues.IntegerValue(reader.ReadInt32()), currentRow, currentColumn)

                        Case Columns.ColumnType.String
                            Dim cellValue As CellValues.StringValue
                            Dim stringIndex As Integer

                            ' A single string is stored as an Int32 index into the cube's shared
                            ' string table, not as text.
                            stringIndex = reader.ReadInt32()

                            ' DirectCast throws if the table returns something other than a
                            ' StringValue, while Nothing passes through to the Failed branch
                            ' below.
                            cellValue = DirectCast(currentRow.Table.Cube.GetDataStore().GetStringTable().GetValue(stringIndex), CellValues.StringValue)

                            If cellValue IsNot Nothing Then
                                ' Records which string-table slot the value came from.
                                cellValue.Index = stringIndex
                                currentCell = New Cell(cellValue, currentRow, currentColumn)
                            Else
                                ' An index with no table entry gives a cell marked Failed instead
                                ' of throwing, so loading carries on past it.
                                currentCell = New Cell(CellStatus.Failed, currentRow, currentColumn)
                            End If

                        Case Columns.ColumnType.Logical
                            ' The Int32 is cast to LogicalType without a range check.
                            currentCell = New Cell(New CellValues.LogicalValue(CType(reader.ReadInt32(), LogicalType)), currentRow, currentColumn)

                        Case Columns.ColumnType.MeasureValue
                            currentCell = New Cell(New CellValues.MeasureValue(reader.ReadDouble()), currentRow, currentColumn)

                        Case Columns.ColumnType.Binary
                            ' Binary data is an Int32 length prefix followed by that many bytes;
                            ' for example, a prefix of 5 reads the next 5 bytes. ReadBytes can
                            ' return fewer bytes at end of stream, which is why the wrapper below
                            ' uses bytes.Length.
                            Dim bytes As Byte() = reader.ReadBytes(ReadItemCount(reader))

                            ' Wraps the whole array, from offset 0 to its actual length, in a
                            ' contiguous stream.
                            currentCell = New Cell(New CellValues.BinaryValue(New Collections.ContiguousByteArray(New ContiguousMemoryStream(bytes, 0, bytes.Length))), currentRow, currentColumn)

                    End Select

                Case AggregationType.List
                    Dim itemCount As Integer
                    Dim i As Integer

                    ' The count is consumed before the type is checked, so a ReferencedBy list or
                    ' an unhandled type still advances the reader by 4 bytes.
                    itemCount = ReadItemCount(reader)

                    Select Case currentColumnType

                        Case Columns.ColumnType.Boolean
                            Dim booleanValueList As CellValues.BooleanValueList

                            ' Capacity is preset to the count, and a count of 0 makes the loop run
                            ' no times, giving an empty list.
                            booleanValueList = New CellValues.BooleanValueList(itemCount)
                            For i = 1 To itemCount

                                booleanValueList.AddItem(reader.ReadBoolean())

                            Next

                            currentCell = New Cell(booleanValueList, currentRow, currentColumn)

                        Case Columns.ColumnType.Reference
                            Dim referenceValueList As CellValues.ReferenceValueList

                            referenceValueList = New CellValues.ReferenceValueList(itemCount)

                            ' Each item is 8 bytes, two Int32 indexes, so a count of 3 consumes 24
                            ' bytes after the prefix.
                            For i = 1 To itemCount

                                sourceColumnIndex = reader.ReadInt32()
                                sourceCellIndex = reader.ReadInt32()
                                referenceValueList.Add(New CellValues.ReferenceValue(sourceColumnIndex, sourceCellIndex))

                            Next

                            ' The flag is set only when requested; otherwise the list keeps
                            ' whatever its constructor set.
                            If ignoreRemovedItems Then
                                referenceValueList.SetIgnoreRemovedItems(True)
                            End If

                            ' Of the list types, only reference lists are tied to their row and
                            ' column here, before the cell is created.
                            referenceValueList.SetParent(currentRow, currentColumn)

                            currentCell = New Cell(referenceValueList, currentRow, currentColumn)

                        Case Columns.ColumnType.ReferencedBy

                        Case Columns.ColumnType.Integer
                            Dim integerValueList As CellValues.IntegerValueList

                            integerValueList = New CellValues.IntegerValueList(itemCount)

                            For i = 1 To itemCount

                                integerValueList.AddItem(reader.ReadInt32())

                            Next

                            currentCell = New Cell(integerValueList, currentRow, currentColumn)

                        Case Columns.ColumnType.String

                            Dim stringValueList As CellValues.StringValueList

                            stringValueList = New CellValues.StringValueList(itemCount)

                            For i = 1 To itemCount
                                ' List strings are stored inline with BinaryReader's
                                ' length-prefixed format, unlike single strings, which go through
                                ' the string table.
                                stringValueList.AddItem(reader.ReadString())
                            Next

                            currentCell = New Cell(stringValueList, currentRow, currentColumn)

                        Case Columns.ColumnType.Logical

                            Dim logicalValueList As CellValues.LogicalValueList

                            logicalValueList = New CellValues.LogicalValueList(itemCount)

                            For i = 1 To itemCount

                                ' Each Int32 is wrapped in a LogicalValue, whereas the Boolean,
                                ' Integer and Double lists take raw primitives.
                                logicalValueList.AddItem(New CellValues.LogicalValue(CType(reader.ReadInt32(), LogicalType)))

                            Next

                            currentCell = New Cell(logicalValueList, currentRow, currentColumn)

                        Case Columns.ColumnType.Double

                            Dim doubleValueList As CellValues.DoubleValueList

                            doubleValueList = New CellValues.DoubleValueList(itemCount)

                            For i = 1 To itemCount

                                doubleValueList.AddItem(reader.ReadDouble())

                            Next

                            currentCell = New Cell(doubleValueList, currentRow, currentColumn)

                        Case Columns.ColumnType.MeasureValue

                            Dim measureValueList As CellValues.MeasureValueList

                            measureValueList = New CellValues.MeasureValueList(itemCount)

                            For i = 1 To itemCount

                                measureValueList.AddItem(New CellValues.MeasureValue(reader.ReadDouble()))

                            Next

                            currentCell = New Cell(measureValueList, currentRow, currentColumn)

                    End Select

            End Select

            ' Nothing here means no branch matched the effective type and aggregation.
            Return currentCell

        End Function


        ''' <summary>
        ''' Has no Mixed tag handling, because the caller passes the type and aggregation directly.
        ''' The result is a bare CellValueBase with no row, column or Cell around it.
        ''' </summary>
        Friend Shared Function DeserializeCellValue(ByVal sectionReader As StreamSectionReader, ByVal cellColumnType As Columns.ColumnType, ByVal cellAggregationType As AggregationType, ByVal context As Object) As CellValueBase

            Dim sourceColumnIndex As Integer
            Dim sourceCellIndex As Integer

            Select Case cellAggregationType

                Case AggregationType.Single

                    Select Case cellColumnType

                        Case Columns.ColumnType.ReferencedBy
                            Return Nothing

                        Case Columns.ColumnType.String
                            Dim currentString As String

                            ' Here a single string is read inline, while DeserializeCell reads a
                            ' string-table index for the same type.
                            currentString = sectionReader.ReadString()

                            Return New CellValues.StringValue(currentString)

                        Case Columns.ColumnType.Boolean
                            Return New CellValues.BooleanValue(sectionReader.ReadBoolean())

                        Case Columns.ColumnType.Double
                            Return New CellValues.DoubleValue(sectionReader.ReadDouble())

                        Case Columns.ColumnType.Integer
                            Return New CellValues.IntegerValue(sectionReader.ReadInt32())

                        Case Columns.ColumnType.Logical
                            Return New CellValues.LogicalValue(CType(sectionReader.ReadInt32(), LogicalType))

                        Case Columns.ColumnType.MeasureValue
                            Return New CellValues.MeasureValue(sectionReader.ReadDouble())

                        Case Columns.ColumnType.Reference
                            sourceColumnIndex = sectionReader.ReadInt32()
                            sourceCellIndex = sectionReader.ReadInt32()

                            Return New CellValues.ReferenceValue(sourceColumnIndex, sourceCellIndex)

                        Case Columns.ColumnType.Binary
                            ' ContiguousByteArray is handed the section reader and reads its own
                            ' payload from it, so this method does not consume a length prefix
                            ' itself.
                            Return New CellValues.BinaryValue(New Collections.ContiguousByteArray(sectionReader))

                    End Select

                Case AggregationType.List
                    Dim itemCount As Integer
                    Dim i As Integer

                    ' Only the negative check applies here; ReadItemCount cannot be used because
                    ' it needs a BinaryReader.
                    itemCount = sectionReader.ReadInt32()

                    If itemCount < 0 Then
                        Throw New InvalidDataException("Invalid item count.")
                    End If

                    Select Case cellColumnType

                        Case Columns.ColumnType.Reference

                            Dim ValueList As CellValues.ReferenceValueList

                            ValueList = New CellValues.ReferenceValueList(itemCount)

                            ' The list is returned without a parent or the ignore-removed flag, so
                            ' a caller needing those must set them.
                            For i = 1 To itemCount

                                sourceColumnIndex = sectionReader.ReadInt32()
                                sourceCellIndex = sectionReader.ReadInt32()
                                ValueList.Add(New CellValues.ReferenceValue(sourceColumnIndex, sourceCellIndex))

                            Next

                            Return ValueList

                        Case Columns.ColumnType.MeasureValue

                            Dim ValueList As CellValues.MeasureValueList

                            ValueList = New CellValues.MeasureValueList(itemCount)

                            For i = 1 To itemCount

                                ValueList.AddItem(New CellValues.MeasureValue(sectionReader.ReadDouble()))

                            Next

                            Return ValueList

                        Case Columns.ColumnType.String

                            Dim ValueList As CellValues.StringValueList

                            ValueList = New CellValues.StringValueList(itemCount)

                            For i = 1 To itemCount

                                ValueList.AddItem(sectionReader.ReadString())

                            Next

                            Return ValueList

                        Case Columns.ColumnType.Double

                            Dim ValueList As CellValues.DoubleValueList

                            ValueList = New CellValues.DoubleValueList(itemCount)

                            For i = 1 To itemCount

                                ValueList.AddItem(sectionReader.ReadDouble())

                            Next

                            Return ValueList

                        Case Columns.ColumnType.Logical

                            Dim ValueList As CellValues.LogicalValueList

                            ValueList = New CellValues.LogicalValueList(itemCount)

                            For i = 1 To itemCount

                                ValueList.AddItem(New CellValues.LogicalValue(CType(sectionReader.ReadInt32(), LogicalType)))

                            Next

                            Return ValueList

                        Case Columns.ColumnType.Boolean

                            Dim ValueList As CellValues.BooleanValueList

                            ValueList = New CellValues.BooleanValueList(itemCount)

                            For i = 1 To itemCount

                                ValueList.AddItem(sectionReader.ReadBoolean())

                            Next

                            Return ValueList

                        Case Columns.ColumnType.Integer

                            Dim ValueList As CellValues.IntegerValueList

                            ValueList = New CellValues.IntegerValueList(itemCount)

                            For i = 1 To itemCount

                                ValueList.AddItem(sectionReader.ReadInt32())

                            Next

                            Return ValueList

                        ' The count has already been consumed, but no items are read for this
                        ' type.
                        Case Columns.ColumnType.ReferencedBy
                            Return Nothing

                    End Select

            End Select

            ' Reached for combinations no case handles, such as a Binary list or Unknown.
            Return Nothing

        End Function

    End Class

End Namespace
