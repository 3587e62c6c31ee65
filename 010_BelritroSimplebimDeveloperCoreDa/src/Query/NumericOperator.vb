' Numeric comparisons, from presence tests to ordering; Unknown is zero, and the later names are
' aliases with the same values, so Equals and Equal compare equal.
Namespace Query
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
    ' Names other parts give the members above
    [Equals] = Equal
    NotEquals = NotEqual
    Undefined = Unknown
    NotSpecified = Unknown
    GreaterThanEqualsTo = GreaterThanOrEqualTo
    LessThanEqualsTo = LessThanOrEqualTo
    IsEmpty = NotExist
    IsNotEmpty = Exist
End Enum
End Namespace
