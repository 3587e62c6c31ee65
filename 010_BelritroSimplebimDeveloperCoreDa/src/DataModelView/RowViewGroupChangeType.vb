' Kinds of change to a row view's group membership; Unknown is zero.
Namespace DataModelView
Public Enum RowViewGroupChangeType
    Unknown
    [Set]
    Added
    Removed
    Cleared
End Enum
End Namespace
