Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper


  ''' <summary>
  ''' Walks forward while vertices stay near pC. If the walk passes the end, vertex 0 is also tested
  ''' because the polygon is closed.
  ''' </summary>
  Private Shared Function TryGetLastPointWithinTolerance(pC As Vector3, polygon() As Double, iStart As Integer, stpp As Integer, tolerance As Double, ByRef pLast As Vector3) As Boolean

    Dim i As Integer = iStart
    Dim found As Boolean = False

    While i < polygon.Length
      Dim p As New Vector3(polygon(i), polygon(i + 1), polygon(i + 2))
      If Vector3.DistanceSquared(pC, p) < tolerance Then
        pLast = p
        found = True
        i += stpp
      Else
        Exit While
      End If
    End While

    'Check the first point of the closed polygon
    If i >= polygon.Length Then
      Dim pFirst As New Vector3(polygon(0), polygon(1), polygon(2))
      If Vector3.DistanceSquared(pC, pFirst) < tolerance Then
        pLast = pFirst
        found = True
      End If
    End If

    Return found

  End Function

  Private Shared Function TryGetDentEnd(pC As Vector3, polygon() As Double, iStart As Integer, stpp As Integer, tolerance As Double, ByRef iEnd As Integer) As Boolean

    Dim i As Integer = 0
    ' A start past the last vertex wraps to vertex 0.
    If iStart <= polygon.Length - stpp Then
      i = iStart
    Else
      i = 0
    End If

    Dim found As Boolean = False
    Dim tolerance2 As Double = tolerance * tolerance

    While i < polygon.Length
      Dim p As New Vector3(polygon(i), polygon(i + 1), polygon(i + 2))
      If Vector3.DistanceSquared(pC, p) < tolerance2 Then
        Dim pNext As Vector3 = Nothing
        If i = polygon.Length - stpp Then
          pNext = New Vector3(polygon(0), polygon(1), polygon(2))
        Else
          pNext = New Vector3(polygon(i + stpp), polygon(i + stpp + 1), polygon(i + stpp + 2))
        End If

        ' Later matches overwrite iEnd, so it ends on the last run vertex that has a long enough
        ' outgoing edge.
        If VectorLength(pNext - p) >= tolerance Then
          iEnd = i
          found = True
        End If

        i += stpp
      Else
        Exit While
      End If
    End While

    'Check the first point of the closed polygon
    If i >= polygon.Length Then
      Dim pFirst As New Vector3(polygon(0), polygon(1), polygon(2))
      Dim pSecond As New Vector3(polygon(stpp + 0), polygon(stpp + 1), polygon(stpp + 2))
      If Vector3.DistanceSquared(pC, pFirst) < tolerance2 Then
        If VectorLength(pSecond - pFirst) >= tolerance Then
          iEnd = 0
          found = True
        End If
      End If
    End If

    Return found

  End Function

  Private Shared Function PointToSegmentDistanceSquared(p1 As Vector3, p2 As Vector3, ByVal p0 As Vector3) As Double

    'Square distance from point P0 to the segment from P1 to P2
    Dim kx, kf, kr As Double
    Dim pProyection, v1, v0 As Vector3

    v1 = p2 - p1    'Vector from p1 to p2
    v0 = p0 - p1    'Vector from P1 to P0

    kf = DotProduct(v0, v1)

    If kf <= 0.0 Then
      'P0 is outside the P1 . P2 segment, beyond P1
      Return Vector3.DistanceSquared(p0, p1)
    End If

    kx = DotProduct(v1, v1)

    If kx <= kf Then
      'P0 is outside the P1 . P2 segment, beyond P2
      Return Vector3.DistanceSquared(p0, p2)
    End If

    'Proyection is inside the segment P1 to P2
    If kx = 0.0 Then
      kr = 0.0
    Else
      kr = kf / kx
    End If

    ' Here kr lies strictly between 0 and 1. Example: p1=(0,0,0), p2=(2,0,0), p0=(1,1,0) give
    ' kf=2, kx=4, kr=0.5, a projection of (1,0,0) and a result of 1.
    pProyection = Vector3.Lerp(p1, p2, kr)

    Return Vector3.DistanceSquared(p0, pProyection)
  End Function

  ''' <summary>
  ''' pLength is a parameter along p0→p1: 0 gives p0 and 1 gives p1.
  ''' </summary>
  Private Shared Function PointAtParameter(p0 As Vector3, p1 As Vector3, pLength As Double) As Vector3
    Return p0 + ((p1 - p0) * pLength)
  End Function

  Private Shared Function SquareDistance(p0 As Vector3, p1 As Vector3) As Double
    'Return the Square Distance between two points

    'Vector 
    Dim d As Vector3 = p0 - p1

    Dim dd As Double = VectorLength(d)

    Return dd * dd

  End Function

  Private Shared Sub GetPointAndNormal(vx As Vertex3DWithNormal, ByRef p As Vector3, ByRef pn As Vector3)
    Dim pPoint As New Vector3(vx.X, vx.Y, vx.Z)
    Dim pNormal As New Vector3(vx.Xn, vx.Yn, vx.Zn)
    p = pPoint
    pn = pNormal
  End Sub

  ''' <summary>
  ''' Z is ignored. Example: (0,0)-(2,0) against (1,-1)-(1,1) gives D=4, S=2, T=2, A=B=0.5, meeting
  ''' at (1,0).
  ''' </summary>
  Public Shared Function IsLineLinesIntersecting(L1P1 As Vector3, L1P2 As Vector3, L2P1 As Vector3, L2P2 As Vector3, checkSegments As Boolean) As Integer

    'Intersection of two lines in the XY plane.
    'The 2 lines are defined by:
    '   L1(s) = L1P1 + (s * (L1P2 - L1P1)),  and
    '   L2(t) = L2P1 + (t * (L2P2 - L2P1)).
    'Returns: 
    '    1 if the lines intersect (within both segments if checkSegments)
    '    0 if the intersection is outside the segments
    '   -1 if the lines are parallel
    '   -2 if the lines are collinear

    'Local variables
    Dim D, S, T As Double 'Denominator and numerators

    Dim A, B As Double 'Parameters of the intersection

    D = (L1P2.X - L1P1.X) * (L2P2.Y - L2P1.Y) - (L1P2.Y - L1P1.Y) * (L2P2.X - L2P1.X)
    S = (L1P1.Y - L2P1.Y) * (L2P2.X - L2P1.X) - (L1P1.X - L2P1.X) * (L2P2.Y - L2P1.Y)
    T = (L1P1.Y - L2P1.Y) * (L1P2.X - L1P1.X) - (L1P1.X - L2P1.X) * (L1P2.Y - L1P1.Y)

    If D = 0.0 Then
      ' A nonzero numerator with D=0 means the lines are parallel but distinct. If both numerators
      ' are zero, the lines are collinear.
      If S <> 0.0 Then
        Return -1
      End If
      If T <> 0.0 Then
        Return -1
      End If
      Return -2
    End If

    A = S / D
    B = T / D

    'The intersection point should be within both segments
    If checkSegments Then
      ' Segment endpoints count as intersecting.
      If A >= 0.0 AndAlso A <= 1.0 AndAlso B >= 0.0 AndAlso B <= 1.0 Then
        Return 1
      End If
      Return 0
    End If

    Return 1
  End Function


End Class
End Namespace
