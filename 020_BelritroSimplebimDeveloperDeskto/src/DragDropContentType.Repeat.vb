''' <summary>Enumeration of possible type names.</summary>
Public Enum DragDropContentType

    ''' <summary>
    ''' Zero is Undefined, so an unset value means no recognised content.
    ''' </summary>
    Undefined = 0
    Table = 1
    Column = 2
    Row = 3
    RowList = 4
    Cell = 5
    SourceID = 6
    SourceIDList = 7

End Enum
