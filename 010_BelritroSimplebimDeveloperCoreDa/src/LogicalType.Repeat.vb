''' <summary>
''' Three-valued logical with False at 0, True at 1 and Unknown at 2, so a zero-initialized value
''' reads as False.
''' </summary>
Public Enum LogicalType As Integer
  [False] = 0
  [True] = 1
  Unknown = 2
End Enum
