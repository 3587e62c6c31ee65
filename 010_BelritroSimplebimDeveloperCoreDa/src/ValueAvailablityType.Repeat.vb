''' <summary>
''' How many values are available: None is 0, Some 1 and All 2, with Unknown last at 3, so a default
''' value reads as None.
''' </summary>
Public Enum ValueAvailablityType As Integer
  None = 0
  Some = 1
  All = 2
  Unknown = 3
End Enum
