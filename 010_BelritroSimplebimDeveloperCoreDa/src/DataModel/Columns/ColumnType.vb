' Column data kinds with explicit codes; 0 is Unknown, and 1 and 10 match no member.
Namespace DataModel.Columns
Public Enum ColumnType
    Unknown = 0
    [Boolean] = 2
    [Double] = 3
    [Integer] = 4
    Logical = 5
    [String] = 6
    Reference = 7
    ReferencedBy = 8
    MeasureValue = 9
    Mixed = 11
    Binary = 12
    [Date] = 13
    DateTime = 14
    TimeOfDay = 15
End Enum
End Namespace
