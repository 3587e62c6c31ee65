' Written for the build: the field codes the cell values put before their value in a cube stream,
' for the two values that write it by name (the others write the number; each single value's code is
' followed by its list's, e.g. Date 20 / DateTime 22, MeasureValue 7 / MeasureValueList 8).
Namespace DataModel.CellValues

    Friend Enum StreamFieldTypeCode As Byte
        [Double] = 3
        StringList = 12
    End Enum

End Namespace
