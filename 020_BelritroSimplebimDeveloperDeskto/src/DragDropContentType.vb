Public Enum DragDropContentType

    ''' <summary>
    ''' As the first member, Undefined is 0, the value of an unset variable.
    ''' </summary>
    Undefined
    Table
    Column
    Row
    RowList
    Cell
    SourceID
    SourceIDList
    Group
    GroupList
    GroupCategory

End Enum

Public Enum ImageSize

    ''' <summary>
    ''' Unknown is 0, the default value.
    ''' </summary>
    Unknown
    Size16
    Size24
    Size32
    Size48
    Size64
    Size128
    Size256

End Enum
