' Decodes one data cube cell from a binary stream into a Cell bound to a given row and column.
' ReadCell first settles the value's type and whether it is a single value or a list. These come
' from the column or, for mixed columns, from a leading type byte. It then reads that value's
' bytes in the order they were written. Single strings are fetched from the cube's shared string
' table through ReadStringCell, while string lists carry their text inline. The reader must sit at
' the start of a cell, and each call leaves it just past the bytes it consumed, so cells are read
' back to back in stream order.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports System.IO

Namespace Global.DataCubeCellReading

    ''' <summary>
    ''' Stateless helper: all work is done in shared functions, and the private constructor stops
    ''' instances from being created.
    ''' </summary>
    Friend Class CellReader

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Reads one cell and returns it, or returns Nothing when the resolved type and aggregation
        ''' pair has no case below. referenceFlag matters only for reference lists, which it makes
        ''' read-only. The stream has no per-cell length, so every case must consume precisely the
        ''' bytes the writer produced; reading one byte too few or too many shifts every later cell
        ''' in the stream.
        ''' </summary>
        Friend Shared Function ReadCell(asBinary As BinaryReader, row As Row, column As ColumnBase, referenceFlag As Boolean) As Cell
            Dim cell As Cell = Nothing
            Dim cellType As ColumnType
            Dim aggregation As AggregationType
            Dim typeCode As StreamFieldTypeCode
            Dim referenceId As Integer
            Dim referenceIndex As Integer
            Dim time As DateTime
            Dim timeText As String
            Dim count As Integer
            Dim index As Integer

            ' Mixed columns hold values of differing types, so each of their cells is prefixed by
            ' one StreamFieldTypeCode byte naming both the value type and whether it is a single
            ' value or a list; other columns store no such byte and use their declared type and
            ' aggregation.
            If column.ColumnType = ColumnType.Mixed Then
                typeCode = CType(asBinary.ReadByte(), StreamFieldTypeCode)
                Select Case typeCode
                    Case StreamFieldTypeCode.BooleanValue
                        cellType = ColumnType.Boolean
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.BooleanList
                        cellType = ColumnType.Boolean
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.DoubleValue
                        cellType = ColumnType.Double
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.DoubleList
                        cellType = ColumnType.Double
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.IntegerValue
                        cellType = ColumnType.Integer
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.IntegerList
                        cellType = ColumnType.Integer
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.MeasureValue
                        cellType = ColumnType.MeasureValue
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.MeasureList
                        cellType = ColumnType.MeasureValue
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.ReferenceValue
                        cellType = ColumnType.Reference
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.ReferenceList
                        cellType = ColumnType.Reference
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.StringValue
                        cellType = ColumnType.String
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.StringList
                        cellType = ColumnType.String
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.LogicalValue
                        cellType = ColumnType.Logical
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.LogicalList
                        cellType = ColumnType.Logical
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.BinaryValue
                        cellType = ColumnType.Binary
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.DateValue
                        cellType = ColumnType.Date
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.DateList
                        cellType = ColumnType.Date
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.DateTimeValue
                        cellType = ColumnType.DateTime
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.DateTimeList
                        cellType = ColumnType.DateTime
                        aggregation = AggregationType.List
                    Case StreamFieldTypeCode.TimeOfDayValue
                        cellType = ColumnType.TimeOfDay
                        aggregation = AggregationType.Single
                    Case StreamFieldTypeCode.TimeOfDayList
                        cellType = ColumnType.TimeOfDay
                        aggregation = AggregationType.List
                    ' An unrecognised code yields Unknown for both, which matches neither branch
                    ' below, so the function returns Nothing after consuming only the type byte.
                    Case Else
                        cellType = ColumnType.Unknown
                        aggregation = AggregationType.Unknown
                End Select
            Else
                cellType = column.ColumnType
                aggregation = column.AggregationType
            End If

            ' Each case reads a fixed layout: Double and MeasureValue take 8 bytes, Integer and
            ' Logical a 4-byte Int32, Boolean one byte, Date and DateTime an Int64 tick count, and
            ' Reference two Int32 values, id then index, 8 bytes in all.
            If aggregation = AggregationType.Single Then
                Select Case cellType
                    Case ColumnType.String
                        ' Single strings are not stored inline; ReadStringCell reads an index into
                        ' the cube's string table instead.
                        cell = ReadStringCell(asBinary, row, column)
                    Case ColumnType.MeasureValue
                        cell = New Cell(New MeasureValue(asBinary.ReadDouble()), row, column)
                    Case ColumnType.Logical
                        ' The Int32 is cast directly to LogicalType, so the stored numbers must
                        ' match that enum's member values.
                        cell = New Cell(New LogicalValue(CType(asBinary.ReadInt32(), LogicalType)), row, column)
                    Case ColumnType.Double
                        cell = New Cell(New DoubleValue(asBinary.ReadDouble()), row, column)
                    Case ColumnType.DateTime
                        ' The Int64 goes straight to DateTime(Int64), so the writer must have
                        ' stored the value's Ticks.
                        time = New DateTime(asBinary.ReadInt64())
                        cell = New Cell(New DateTimeValue(time), row, column)
                    Case ColumnType.Integer
                        cell = New Cell(New IntegerValue(asBinary.ReadInt32()), row, column)
                    Case ColumnType.Date
                        time = New DateTime(asBinary.ReadInt64())
                        cell = New Cell(New DateValue(time), row, column)
                    Case ColumnType.Reference
                        referenceId = asBinary.ReadInt32()
                        referenceIndex = asBinary.ReadInt32()
                        cell = New Cell(New ReferenceValue(referenceId, referenceIndex), row, column)
                    Case ColumnType.TimeOfDay
                        time = New DateTime(asBinary.ReadInt64())
                        ' The time zone text follows its ticks as ContiguousMemoryStream.WriteString
                        ' writes it: an Int32 length, then two bytes (UTF-16) per char.
                        timeText = System.Text.Encoding.Unicode.GetString(asBinary.ReadBytes(asBinary.ReadInt32() * 2))
                        ' Only the clock part of the ticks is kept; milliseconds become a
                        ' three-digit string, so 7 ms turns into "007" and 250 ms into "250".
                        cell = New Cell(New TimeOfDayValue(New TimeOfDay(time.Hour, time.Minute, time.Second, time.Millisecond.ToString("000"), timeText)), row, column)
                    Case ColumnType.Boolean
                        cell = New Cell(New BooleanValue(asBinary.ReadBoolean()), row, column)
                End Select
            ElseIf aggregation = AggregationType.List Then
                ' A list is an Int32 item count followed by that many items, each in the per-item
                ' form its case below reads.
                count = asBinary.ReadInt32()
                ' Every item takes at least one byte, so a count above the bytes left in a
                ' seekable stream cannot be valid; for example, with 10 bytes remaining a count of
                ' 11 throws. Negative counts are rejected too, while non-seekable streams get only
                ' the sign check.
                If count < 0 OrElse (asBinary.BaseStream.CanSeek AndAlso count > asBinary.BaseStream.Length - asBinary.BaseStream.Position) Then
                    Throw New InvalidDataException("Invalid list length in cell data.")
                End If
                Select Case cellType
                    Case ColumnType.Double
                        Dim doubleValues As New DoubleValueList(count)
                        ' A count of zero skips the loop and yields an empty list.
                        For index = 1 To count
                            doubleValues.AddItem(asBinary.ReadDouble())
                        Next
                        cell = New Cell(doubleValues, row, column)
                    Case ColumnType.String
                        Dim stringValues As New StringValueList(count)
                        For index = 1 To count
                            ' Unlike single string cells, list items are stored inline:
                            ' BinaryReader.ReadString reads a 7-bit encoded byte length and then
                            ' the text in the reader's encoding.
                            stringValues.AddItem(asBinary.ReadString())
                        Next
                        cell = New Cell(stringValues, row, column)
                    Case ColumnType.MeasureValue
                        Dim measureValues As New MeasureValueList(count)
                        For index = 1 To count
                            measureValues.AddItem(New MeasureValue(asBinary.ReadDouble()))
                        Next
                        cell = New Cell(measureValues, row, column)
                    Case ColumnType.Boolean
                        Dim booleanValues As New BooleanValueList(count)
                        For index = 1 To count
                            booleanValues.AddItem(asBinary.ReadBoolean())
                        Next
                        cell = New Cell(booleanValues, row, column)
                    Case ColumnType.Reference
                        ' Each reference is stored as one Int64 (table and row key), as
                        ' ReferenceValueList.AppendToStream writes it.
                        Dim referenceValues As New ReferenceValueList(count)
                        For index = 1 To count
                            referenceValues.AddInternal(asBinary.ReadInt64())
                        Next
                        ' With referenceFlag set, the list is switched to read-only behaviour
                        ' before backlinks are assigned and before it is wrapped in a cell.
                        If referenceFlag Then
                            referenceValues.SetReadOnlyBehaviour(True)
                        End If
                        ' The list is tied to its owning row and column only after all items are
                        ' added, so this call sees the complete list.
                        referenceValues.AssignBacklinks(row, column)
                        cell = New Cell(referenceValues, row, column)
                    Case ColumnType.Logical
                        Dim logicalValues As New LogicalValueList(count)
                        For index = 1 To count
                            logicalValues.AddItem(New LogicalValue(CType(asBinary.ReadInt32(), LogicalType)))
                        Next
                        cell = New Cell(logicalValues, row, column)
                    Case ColumnType.Integer
                        Dim integerValues As New IntegerValueList(count)
                        For index = 1 To count
                            integerValues.AddItem(asBinary.ReadInt32())
                        Next
                        cell = New Cell(integerValues, row, column)
                    Case ColumnType.TimeOfDay
                        ' Each item is written as a single TimeOfDay cell is, so it is read the same way.
                        Dim timeOfDayValues As New TimeOfDayValueList(Nothing)
                        For index = 1 To count
                            time = New DateTime(asBinary.ReadInt64())
                            ' Each item costs 8 bytes of ticks, 4 bytes of length and two bytes
                            ' per character, so an item whose zone text has three characters takes
                            ' 18 bytes.
                            timeText = System.Text.Encoding.Unicode.GetString(asBinary.ReadBytes(asBinary.ReadInt32() * 2))
                            timeOfDayValues.AddItem(New TimeOfDayValue(New TimeOfDay(time.Hour, time.Minute, time.Second, time.Millisecond.ToString("000"), timeText)))
                        Next
                        cell = New Cell(timeOfDayValues, row, column)
                End Select
            End If

            ' This is Nothing when no case above matched the resolved type and aggregation.
            Return cell
        End Function

        ''' <summary>
        ''' Reads an Int32 index and resolves it through the cube reached via row.Table.Cube, so the
        ''' row must already belong to a table in a cube. The index is kept on the value next to its
        ''' text; for example, index 42 gives the text from GetStringValue(42) with Index set to 42.
        ''' </summary>
        Private Shared Function ReadStringCell(asBinary As BinaryReader, row As Row, column As ColumnBase) As Cell
            Dim index As Integer
            Dim value As StringValue

            index = asBinary.ReadInt32()
            value = New StringValue(row.Table.Cube.GetStringValue(index))
            If value IsNot Nothing Then
                value.Index = index
                Return New Cell(value, row, column)
            End If
            Return New Cell(CellStatus.Failed, row, column)
        End Function

    End Class

End Namespace
