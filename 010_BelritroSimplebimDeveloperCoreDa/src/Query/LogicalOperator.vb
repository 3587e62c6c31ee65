Namespace Query
''' <summary>
''' Starts at 1 with no Unknown member, unlike the other operator enums.
''' </summary>
Public Enum LogicalOperator
    Exist = 1
    NoExist = 2
    Equal = 3
    NotEqual = 4
    ' Names other parts give the members above
    EqualsOperator = Equal
    NotEqualsOperator = NotEqual
    IsEmpty = NoExist
End Enum
End Namespace
