''' <summary>
''' Integer-backed geometry type codes, each set explicitly, running from Unknown at 0 to
''' ShrinkWrapBody at 10.
''' </summary>
Public Enum GeometryType As Integer
  Unknown = 0
  Point2D = 1
  Point3D = 2
  Line2D = 3
  Line3D = 4
  CircularArc2D = 5
  PlaneStraightEdge = 6
  PlaneStraightEdgeWithVoids = 7
  BoundingBox = 8
  Prism = 9
  ShrinkWrapBody = 10
End Enum
