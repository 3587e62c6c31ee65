''' <summary>
''' Implicit values start at 0, so Unknown is the default.
''' </summary>
Public Enum AggregationType
    Unknown
    [Single]
    List
    ' Names other parts give the members above: one value per cell, or a list of values
    None = Unknown
    Undefined = Unknown
    First = [Single]
    FirstItem = [Single]
    SingleValue = [Single]
    Value = [Single]
    Scalar = [Single]
    Unique = [Single]
    Sum = [Single]
    Count = [Single]
    Avg = [Single]
    Average = [Single]
    DistinctCount = [Single]
    Common = [Single]
    Max = [Single]
    Min = [Single]
    Distinct = List
    UniqueDistinct = List
    Concatenate = List
    ConcatenatedList = List
    Multiple = List
    Aggregation = List
    AllValues = List
    FirstValue = [Single]
End Enum
