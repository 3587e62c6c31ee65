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
    ' Content kinds part 008's movie palette reports when actors or rows land on it
    ActorKey
    ActorKeyCollection
    RowCollection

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
    ' The small image size (16 pixels), as parts 020 and 022 name it
    Small = Size16

End Enum
