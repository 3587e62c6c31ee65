' Time-of-day comparisons: presence, equality and ordering; Unknown is zero.
Namespace Query
Public Enum TimeOfDayOperator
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
