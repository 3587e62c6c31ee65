''' <summary>
''' Zero is False, so a default value is False, not Unknown.
''' </summary>
Public Enum LogicalType
    [False] = 0
    [True] = 1
    [Unknown] = 2
    ' Names other parts give the member above
    Undefined = [Unknown]
    Unset = [Unknown]
    Positive = [True]
    TrueType = [True]
    [On] = [True]
    Negative = [False]
    FalseType = [False]
    [Off] = [False]
End Enum
