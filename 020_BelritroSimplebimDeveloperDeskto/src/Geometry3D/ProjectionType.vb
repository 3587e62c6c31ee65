' Projection choice for setProjectionMode and Set2DProjectionType; Orthogonal is 0 and Perspective
' is 1.
Namespace Geometry3D
    Public Enum ProjectionType
        Orthogonal
        Perspective
    End Enum
End Namespace
