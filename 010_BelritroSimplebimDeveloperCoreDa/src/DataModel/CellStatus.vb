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
End Enum
End Namespace
