''' <summary>
''' How values spread: none, one, several, or all different; NoValues is the default zero.
''' </summary>
Public Enum ValueDistributionType
    NoValues
    SingleValue
    MultipleValues
    UniqueValues
    Unknown
End Enum
