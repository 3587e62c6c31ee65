Namespace DataModel
''' <summary>
''' Failure states are negative, Available is the only positive value and zero is Unknown.
''' </summary>
Public Enum CellStatus
    Unknown = 0
    Available = 1
    Unavailable = -1
    Unsupported = -2
    Notimplemented = -3
    Failed = -4
    InvalidColumn = -5
    ' Names other parts give the members above
    HasValue = Available
    Valid = Available
    Value = Available
    Ok = Available
    NonEmpty = Available
    Normal = Available
    Empty = Unavailable
    Null = Unavailable
    ConversionFailure = Failed
    Invalid = Failed
    OutOfRange = Failed
    NormalValue = Available
    Occupied = Available
    Active = Available
    ' A cell whose value comes from its row group's source (005 TableWrapper)
    Source = 2
    ' A cell an import must not overwrite (025 ClassificationWriter.PropertyColumns keeps its value)
    Locked = 3
End Enum
End Namespace
