' Distinguishes 3D from 2D reference geometry, with values starting at one.
Namespace ReferenceGeometry
Public Enum ReferenceGeometryType As Integer
    Geometry3D = 1
    Geometry2D = 2
End Enum
End Namespace
