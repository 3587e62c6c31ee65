Namespace ReferenceGeometry
''' <summary>
''' 
''' </summary>
''' <remarks>Still legacy</remarks>
Public Enum ReferenceGeometryType
  ''' <summary>
  ''' The only member is 1, so the zero default of an unset field is not a member.
  ''' </summary>
  Geometry3D = 1
End Enum
End Namespace
