''' <summary>
''' Zero is False, so a default value is False, not Unknown.
''' </summary>
Public Enum LogicalType
    [False] = 0
    [True] = 1
    [Unknown] = 2
End Enum
