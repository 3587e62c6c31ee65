''' <summary>
''' Integer-backed spatial relationship kinds, with Unknown at 0 kept distinct from None at 1.
''' </summary>
Public Enum SpatialRelationship As Integer
  Unknown = 0
  None = 1
  Duplicate = 2
  Inside = 3
  Overlapping = 4
  Through = 5
  Touching = 6
End Enum
