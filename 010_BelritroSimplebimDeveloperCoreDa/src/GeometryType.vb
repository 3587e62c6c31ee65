''' <summary>
''' Root-level geometry kinds, separate from Geometry.GeometryType, whose members and values differ.
''' </summary>
Public Enum GeometryType
    Unknown
    Point2D
    Point3D
    Line2D
    Line3D
    CircularArc2D
    PlaneStraightEdge
    PlaneStraightEdgeWithVoids
    BoundingBox
    Prism
    ShrinkWrapBody
End Enum
