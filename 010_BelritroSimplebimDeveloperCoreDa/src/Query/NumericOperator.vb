Namespace Query
''' <summary>
''' Values match the same-named members of TimeOfDayOperator, DateOperator and DateTimeOperator.
''' </summary>
Public Enum NumericOperator
    Unknown
    Exist
    NotExist
    Equal
    NotEqual
    GreaterThan
    GreaterThanOrEqualTo
    LessThan
    LessThanOrEqualTo
End Enum
End Namespace
