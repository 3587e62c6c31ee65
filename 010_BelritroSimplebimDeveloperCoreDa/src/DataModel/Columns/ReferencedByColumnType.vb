' Scope a referenced-by column matches, widest first; Unknown is the default zero.
Namespace DataModel.Columns
Public Enum ReferencedByColumnType
    Unknown
    AnyTableAnyColumn
    TableIdentityAnyColumn
    TableIdentityColumnIdentity
    TableClassificationColumnIdentity
End Enum
End Namespace
