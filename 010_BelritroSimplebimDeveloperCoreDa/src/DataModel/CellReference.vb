Namespace DataModel

    ''' <summary>
    ''' The address of a cell by its table, column and row key values, as Model.TestForInvalidCellReference
    ''' looks it up (written from that caller).
    ''' </summary>
    Friend Structure CellReference
        Friend TableId As Integer
        Friend ColumnId As Integer
        Friend RowId As Integer
    End Structure

End Namespace
