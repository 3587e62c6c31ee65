''' <summary>
''' How many values are present: none, some or all; None is zero and Unknown comes last, at 3.
''' </summary>
Public Enum ValueAvailablityType
    None
    Some
    All
    Unknown
End Enum
