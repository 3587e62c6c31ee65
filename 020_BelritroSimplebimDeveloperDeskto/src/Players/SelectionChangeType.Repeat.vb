' Selection change kinds, with None as 0 and the default, and Empty as 6.
Namespace Players
Public Enum SelectionChangeType
    None
    Add
    Remove
    Clear
    AddRemove
    Reset
    Empty
End Enum
End Namespace
