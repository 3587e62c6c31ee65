''' <summary>
''' Value distribution kinds in the order NoValues, SingleValue, MultipleValues and UniqueValues.
''' Unknown is 4, so a zero-initialized value reads as NoValues.
''' </summary>
Public Enum ValueDistributionType As Integer
  NoValues = 0
  SingleValue = 1
  MultipleValues = 2
  UniqueValues = 3
  Unknown = 4
End Enum
