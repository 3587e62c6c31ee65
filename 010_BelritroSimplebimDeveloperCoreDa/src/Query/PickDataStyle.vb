' How much pick data to build, from Minimal at 1 to Full at 3.
Namespace Query
Public Enum PickDataStyle
    Minimal = 1
    Expanded = 2
    Full = 3
End Enum
End Namespace
