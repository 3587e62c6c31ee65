''' <summary>
''' Implicit values start at 0, so Unknown is the default.
''' </summary>
Public Enum AggregationType
    Unknown
    [Single]
    List
End Enum
