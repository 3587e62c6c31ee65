' Integer-backed kinds of ReferencedBy column, with Unknown at 0 as the default value.
Namespace DataModel
Namespace Columns
Public Enum ReferencedByColumnType As Integer

  Unknown = 0

  AnyTableAnyColumn = 1
  TableIdentityAnyColumn = 2
  TableIdentityColumnIdentity = 3
  TableClassificationColumnIdentity = 4

End Enum
End Namespace
End Namespace
