''' <summary>
''' Selects exact, prefix or substring matching for a coordinate; the values follow declaration
''' order from zero.
''' </summary>
Public Enum CoordinateMatchType
    Exact
    Starts
    Contains
End Enum
