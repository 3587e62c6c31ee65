' Two projections, where an unset variable defaults to Orthogonal, which is 0.
Namespace Geometry3D
Public Enum ProjectionType
    Orthogonal
    Perspective
End Enum
End Namespace
