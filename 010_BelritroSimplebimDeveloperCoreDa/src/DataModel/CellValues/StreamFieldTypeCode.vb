' Written for the build: the field codes the cell values put before their value in a cube stream
' (AppendToStreamSection/AppendToStream), and that the cell readers (RowCellCollection.LoadValue,
' CellReader) switch on. The
' numbers are the ones the value classes write; each single value's code is followed by its list's,
' e.g. Date 20 / DateTime 22, Measure 7 / MeasureList 8.
Namespace DataModel.CellValues

    Friend Enum StreamFieldTypeCode As Byte
        [Boolean] = 1
        BooleanList = 2
        [Double] = 3
        DoubleList = 4
        [Integer] = 5
        IntegerList = 6
        Measure = 7
        MeasureList = 8
        Reference = 9
        ReferenceList = 10
        [String] = 11
        StringList = 12
        Logical = 13
        LogicalList = 14
        ByteArray = 19
        [Date] = 20
        DateTime = 22
        TimeOfDay = 24
        TimeOfDayList = 25
        ' The names the memory-stream cell reader (DataCubeCellReading.CellReader) gives the codes
        BooleanValue = [Boolean]
        DoubleValue = [Double]
        IntegerValue = [Integer]
        MeasureValue = Measure
        ReferenceValue = Reference
        StringValue = [String]
        LogicalValue = Logical
        BinaryValue = ByteArray
        DateValue = [Date]
        DateList = 21
        DateTimeValue = DateTime
        DateTimeList = 23
        TimeOfDayValue = TimeOfDay
    End Enum

End Namespace
