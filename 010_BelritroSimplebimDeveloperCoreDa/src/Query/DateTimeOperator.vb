' Comparisons for date-time values: presence, equality, ordering, and same calendar week, month,
' quarter, year, day or hour.
Namespace Query
Public Enum DateTimeOperator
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
    SameCalendarDay
    SameCalendarHour
End Enum
End Namespace
