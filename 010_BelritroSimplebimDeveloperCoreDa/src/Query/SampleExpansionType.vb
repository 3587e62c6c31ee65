' How a sample widens: not at all, to all or filtered rows of sample tables, or to filtered rows
' of any table.
Namespace Query
Public Enum SampleExpansionType
    Undefined
    None
    SampleTablesAllRows
    SampleTablesFilteredRows
    AnyTablesFilteredRows
End Enum
End Namespace
