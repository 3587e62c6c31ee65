''' <summary>
''' Selects equality, prefix or substring matching for an item value; the implicit values run from 0
''' to 2.
''' </summary>
Public Enum ItemValueMatchType
    Equals
    StartsWith
    Contains
End Enum
