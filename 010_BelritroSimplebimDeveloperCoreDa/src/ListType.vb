''' <summary>
''' Collection kinds for list values, from ordered List to Array; Unknown is zero.
''' </summary>
Public Enum ListType
    Unknown
    List
    UniqueList
    [Set]
    Bag
    Array
End Enum
