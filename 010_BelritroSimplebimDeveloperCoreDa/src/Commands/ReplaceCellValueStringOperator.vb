' Picks where a string replace applies, from the whole value through start, end or anywhere to a
' regular expression match or its inverse, numbered 1 to 6.
Namespace Commands
Public Enum ReplaceCellValueStringOperator
    Everything = 1
    Start = 2
    [End] = 3
    Anywhere = 4
    RegularExpression = 5
    RegularExpressionInverse = 6
    ' Names other parts give the members above
    ReplaceWhole = Everything
    StartsWith = Start
    ReplaceStartWithin = Start
    EndsWith = [End]
    ReplaceEndWithin = [End]
    Contains = Anywhere
    ReplaceWithin = Anywhere
End Enum
End Namespace
