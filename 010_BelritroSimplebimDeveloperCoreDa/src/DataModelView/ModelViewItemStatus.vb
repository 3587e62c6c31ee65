' Whether an item is outside a view's scope, or inside and filtered out or in.
Namespace DataModelView
Public Enum ModelViewItemStatus
    Unknown = 0
    OutOfScope = 1
    InScopeFilteredOut = 2
    InScopeFilteredIn = 3
End Enum
End Namespace
