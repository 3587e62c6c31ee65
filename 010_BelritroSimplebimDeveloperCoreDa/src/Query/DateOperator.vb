Namespace Query
''' <summary>
''' Values match DateTimeOperator member for member; that enum only appends Day and Hour.
''' </summary>
Public Enum DateOperator
    Unknown
    Exist
    NotExist
    Equal
    NotEqual
    GreaterThan
    GreaterThanOrEqualTo
    LessThan
    LessThanOrEqualTo
    SameCalendarWeek
    SameCalendarMonth
    SameCalendarQuarter
    SameCalendarYear
    ' Names other parts give the members above
    IsEmpty = NotExist
    IsNotEmpty = Exist
End Enum
End Namespace
