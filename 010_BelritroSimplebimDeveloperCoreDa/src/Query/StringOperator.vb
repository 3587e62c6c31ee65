Namespace Query
Public Enum StringOperator
    Unknown
    ''' <summary>
    ''' No operator (the name most callers use for Unknown).
    ''' </summary>
    None = Unknown
    Equal
    NotEqual
    Contains
    NotContains
    StartsWith
    NotStartsWith
    EndsWith
    NotEndsWith
    ''' <summary>
    ''' Explicit values give Like 9, Match 10, NotLike 11, NotMatch 12, whatever the declaration
    ''' order.
    ''' </summary>
    [Like] = 9
    NotLike = 11
    Match = 10
    NotMatch = 12
    ' Names other parts give the members above
    StartWith = StartsWith
    EndWith = EndsWith
    Wildcard = [Like]
    RegEx = Match
    [Equals] = Equal
    EqualTo = Equal
    NotEquals = NotEqual
    NotEqualTo = NotEqual
    Undefined = Unknown
    Unresolved = Unknown
    Matches = Match
    NotWildcard = NotLike
    NotRegex = NotMatch
End Enum
End Namespace
