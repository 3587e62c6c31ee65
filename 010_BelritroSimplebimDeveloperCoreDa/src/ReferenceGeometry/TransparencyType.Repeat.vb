Namespace ReferenceGeometry
''' <summary>
''' Specify the normal/default defined transparency types
''' </summary>
''' <remarks>Value of the types are represented as percentage value between range from 0 - as invisible - to 100 - as opaque where intermediate values are transparency percentage values</remarks>
Public Enum TransparencyType
  ''' <summary>
  ''' Members are opacity percentages, so Transparent25 is 75. Undefined (-1) lies outside the 0 to
  ''' 100 range, so range checks must handle it separately.
  ''' </summary>
  Undefined = -1
  Opaque = 100
  Transparent25 = 75
  Transparent50 = 50
  Transparent75 = 25
  Invisible = 0
End Enum
End Namespace
