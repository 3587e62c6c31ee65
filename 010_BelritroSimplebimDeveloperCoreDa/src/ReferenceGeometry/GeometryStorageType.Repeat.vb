' Geometry storage modes, with Default at 0 and Native, Compressed and Array taking the single-bit
' values 1, 2 and 4.
Namespace ReferenceGeometry
Public Enum GeometryStorageType
  [Default] = 0
  Native = 1
  Compressed = 2
  Array = 4
End Enum
End Namespace
