Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.[Math].Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Works in XY only: the inputs' Z is ignored and the result's Z is 0. Returns -1 when
    ''' parallel, -2 when coincident (point set to L2P2), 0 when checkSegments is set and the
    ''' crossing lies outside either segment, and 1 otherwise. IntersectionPoint is written only for
    ''' -2 and 1.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> Public Shared Function TryGetLinesIntersectionPoint(ByVal L1P1 As Vector3, ByVal L1P2 As Vector3, ByVal L2P1 As Vector3, ByVal L2P2 As Vector3, ByVal checkSegments As Boolean, ByRef IntersectionPoint As Vector3) As Integer
        'https://rosettacode.org/wiki/Find_the_intersection_of_two_lines
        Dim denom As Double = (L1P2.X - L1P1.X) * (L2P2.Y - L2P1.Y) - (L1P2.Y - L1P1.Y) * (L2P2.X - L2P1.X)
        Dim tNum As Double = (L1P1.Y - L2P1.Y) * (L2P2.X - L2P1.X) - (L1P1.X - L2P1.X) * (L2P2.Y - L2P1.Y)
        Dim uNum As Double = (L1P1.Y - L2P1.Y) * (L1P2.X - L1P1.X) - (L1P1.X - L2P1.X) * (L1P2.Y - L1P1.Y)
        Dim v As New Vector3
        ' Only an exact zero counts as parallel; nearly parallel lines give a very large t.
        If denom = 0.0 Then
            'Lines are parallel
            If tNum <> 0.0 OrElse uNum <> 0.0 Then
                Return -1
            End If
            'Lines are coincident
            IntersectionPoint = L2P2
            Return -2
        End If
        ' With L1 (0,0)-(2,2) and L2 (0,2)-(2,0), denom is -8 and tNum is -4, so t = 0.5 and the
        ' point is (1,1).
        Dim t As Double = tNum / denom
        Dim u As Double = uNum / denom
        If checkSegments Then
            If (Not (t >= 0 AndAlso t <= 1)) OrElse (Not (u >= 0 AndAlso u <= 1)) Then
                Return 0
            End If
        End If
        v.X = L1P1.X + t * (L1P2.X - L1P1.X)
        v.Y = L1P1.Y + t * (L1P2.Y - L1P1.Y)
        v.Z = 0.0
        IntersectionPoint = v
        Return 1
    End Function

    ''' <summary>
    ''' Positive when P2 lies left of the directed line from P0 to P1 in XY, negative when it lies
    ''' right, zero when collinear.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> Public Function isLeft(ByVal P0 As Vector3, ByVal P1 As Vector3, ByVal P2 As Vector3) As Double
        Return (P1.X - P0.X) * (P2.Y - P0.Y) - (P2.X - P0.X) * (P1.Y - P0.Y)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)> Public Shared Function TryGetPlaneLineIntersection(ByVal lineStartPoint As Vector3, ByVal lineEndPoint As Vector3, ByVal planeNormal As Vector3, ByVal planePoint As Vector3, ByRef t As Double,
                                                                                                  ByRef intersectionPoint As Vector3) As Boolean

        ' t is the fraction of the way from start to end: num = 2 and denom = 4 give t = 0.5, the
        ' midpoint.
        Dim marginError As Double = 0.000001
        Dim point As Vector3 = New Vector3()
        Dim denom As Double
        Dim lineVector As Vector3
        Dim num As Double
        Dim absDenom As Double
        Dim tolerance As Double

        'Find the line vector/direction
        lineVector = lineEndPoint - lineStartPoint

        'Compute the distance term of the line start point to the plane
        num = planeNormal.Dot(planePoint) - (planeNormal.X * lineStartPoint.X + planeNormal.Y * lineStartPoint.Y + planeNormal.Z * lineStartPoint.Z)

        'Calculate the dot product of the normal and the line vector
        denom = planeNormal.X * lineVector.X + planeNormal.Y * lineVector.Y + planeNormal.Z * lineVector.Z

        If denom < 0 Then
            absDenom = -denom
        Else
            absDenom = denom
        End If

        ' The parallel test is relative: |denom| <= |num| * 1e-6. When both are zero, the line
        ' lies in the plane and still returns False with t = MaxValue.
        If num < 0 Then
            tolerance = -num * marginError
        Else
            tolerance = num * marginError
        End If

        'Line and plane are (nearly) parallel - line will not intersect.
        If absDenom <= tolerance Then
            t = Double.MaxValue
            Return False
        End If

        'Find the parameter defining the intersection point
        t = num / denom

        'Setup the intersection Point
        point.X = lineStartPoint.X + t * lineVector.X
        point.Y = lineStartPoint.Y + t * lineVector.Y
        point.Z = lineStartPoint.Z + t * lineVector.Z

        'Evaluate t to find whether line contains the intersection point
        If t >= 0 AndAlso t <= 1 Then

            intersectionPoint = point

            Return True

        Else

            ' Hits outside the segment leave intersectionPoint unchanged, but t still holds the
            ' line parameter.
            Return False

        End If

    End Function

    <MethodImpl(MethodImplOptions.NoInlining)> Public Shared Function TryGetPlaneRayIntersection(ByVal rayVector As Vector3, ByVal rayPoint As Vector3, ByVal planeNormal As Vector3, ByVal planePoint As Vector3, ByVal checkDirection As Boolean, ByRef t As Double,
                                                                                                 ByRef intersectionPoint As Vector3) As Boolean

        Dim marginError = 0.000001
        Dim point As Vector3 = New Vector3
        Dim normalDotRayVector As Double
        Dim normalDotVectorToPlanePoint As Double
        Dim inflatedSmallValue As Double
        Dim inflatedLargeValue As Double

        ' Negated so that t comes out positive when the plane lies ahead of rayPoint along
        ' rayVector.
        normalDotVectorToPlanePoint = -planeNormal.Dot(rayPoint - planePoint)
        normalDotRayVector = planeNormal.Dot(rayVector)

        If normalDotRayVector < 0 Then
            inflatedSmallValue = -normalDotRayVector
        Else
            inflatedSmallValue = normalDotRayVector
        End If

        ' Same relative near-parallel test as for segments.
        If normalDotVectorToPlanePoint < 0 Then
            inflatedLargeValue = -normalDotVectorToPlanePoint * marginError
        Else
            inflatedLargeValue = normalDotVectorToPlanePoint * marginError
        End If

        ' Make sure ray does not move (nearly) parallel to plane
        If inflatedSmallValue <= inflatedLargeValue Then
            t = Double.MaxValue
            Return False
        End If

        ' Get the t parameter from parametric equation of ray
        t = normalDotVectorToPlanePoint / normalDotRayVector

        ' Check to see if t is positive
        ' This is the check for the ray direction

        If checkDirection Then
            ' Without checkDirection, hits behind rayPoint (t < 0) are returned too.
            If t < 0 Then _
                Return False
        End If

        ' Plug t into parametric equation to find the point and then return this point
        point.X = rayPoint.X + t * rayVector.X
        point.Y = rayPoint.Y + t * rayVector.Y
        point.Z = rayPoint.Z + t * rayVector.Z
        intersectionPoint = point
        Return True


    End Function


    <MethodImpl(MethodImplOptions.NoInlining)> Public Function CollisionDetection(ByVal box1 As List(Of Face), ByVal box2 As List(Of Face)) As Boolean

        'Mid(cascade point out of the bbox of o2)
        Dim referenceSupportPnt As Vector3 = New Vector3(1, 1, 1)

        'First Simplex point
        Dim SimplexP0 = New Vector3

        'Second simplex point - Point away from the first
        Dim SimplexP1 = New Vector3

        'Third simplex point
        Dim SimplexP2 = New Vector3

        ' Starts at the origin and is filled by triangle only once three points are kept.
        Dim SimplexP3 = New Vector3

        Dim supportPointsSet(4) As Vector3

        Dim nrPointsSimplex As Integer = 0

        '[1] - Initial support S1
        SimplexP2 = support(box1, box2, referenceSupportPnt)

        '[2] - Direction d1 = -S1 this is the direction to apply to find the second support point
        referenceSupportPnt = -SimplexP2

        '[3] - Initial support S2 -> based in the first support
        SimplexP1 = support(box1, box2, referenceSupportPnt)

        '[4] - If the current Dot product between the new direction (d2) and the support point (S2) is negative. There is no collision
        If (SimplexP1.Dot(referenceSupportPnt) < 0) Then
            'No collision
            Return False
        End If

        '[5] - Define a new direction perpendicular to S1S2, pointing towards the origin
        referenceSupportPnt = (SimplexP2 - SimplexP1).Cross(-SimplexP1)
        nrPointsSimplex = 2

        ' At most 50 support points are tried; if the loop ends undecided, no collision is
        ' reported.
        For i As Integer = 0 To 49

            'Add support point - based the current supported direction and the current simplex point
            SimplexP0 = support(box1, box2, referenceSupportPnt)

            'Find if the new support point passes the origin
            If SimplexP0.Dot(referenceSupportPnt) < 0.0 Then

                'No collision
                Return False

            Else

                ' #Check if the simplex contains the origin
                If (ContainsOrigin(SimplexP0, SimplexP1, SimplexP2, SimplexP3, referenceSupportPnt, nrPointsSimplex)) Then

                    Return True

                End If
            End If

        Next

        Return False

    End Function

    <MethodImpl(MethodImplOptions.NoInlining)> Public Function ContainsOrigin(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef d As Vector3, ByRef dir As Vector3, ByRef nrPointsSimplex As Integer) As Boolean

        If (nrPointsSimplex = 2) Then

            ' With two points, a is the support point just added, b the newer earlier point and c
            ' the older one.
            Return triangle(a, b, c, d, nrPointsSimplex, dir)

        End If

        ' Any point count other than 2 or 3 returns False.
        Return nrPointsSimplex = 3 AndAlso tetrahedron(a, b, c, d, nrPointsSimplex, dir)

    End Function

    <MethodImpl(MethodImplOptions.NoInlining)> Public Function line(ByRef a As Vector3,
          ByRef b As Vector3,
          ByRef c As Vector3,
          ByRef nrPointsSimplex As Integer,
          ByRef dir As Vector3) As Boolean
        Dim ab As Vector3 = b - a
        Dim ao As Vector3 = -a

        dir = ab.Cross(ao)
        c = b
        b = a
        nrPointsSimplex = 2

        Return False
    End Function


    <MethodImpl(MethodImplOptions.NoInlining)> Public Function triangle(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef d As Vector3, ByRef nrPointsSimplex As Integer, ByRef dir As Vector3) As Boolean

        'dir
        Dim ao As Vector3 = -a

        'ab
        Dim ab As Vector3 = b - a

        'ac
        Dim ac As Vector3 = c - a

        'Find the plane's normal
        Dim abc As Vector3 = ab.Cross(ac)

        'ABPerp
        Dim ABPerp As Vector3 = ab.Cross(abc)

        ' ABPerp is ab x (ab x ac). It lies in the triangle's plane, is perpendicular to ab and
        ' points away from c, so a positive dot means the origin is outside edge ab.
        If (ABPerp.Dot(ao) > 0) Then

            'C is discarded, the new simplex points are now A and B
            c = b
            b = a

            'The new support is in the perpendicular direction of AB towards the origin
            dir = ab.Cross(ao)

            Return False

        End If

        'ACPerp
        Dim ACPerp As Vector3 = abc.Cross(ac)

        ' ACPerp points away from b within the triangle's plane. In this branch c is kept and only
        ' b is replaced by a.
        If (ACPerp.Dot(ao) > 0) Then

            'B is discarded, the new simplex points are now A and C
            b = a

            'The new support is in the perpendicular direction of AC towards the origin
            dir = ac.Cross(ao)

            Return False

        End If

        'Origin is above or below the triangle
        If (abc.Dot(ao) > 0) Then

            ' Assignment order matters here: each line reads a slot before the next one overwrites
            ' it, so d, c and b take the old c, b and a, and the next support point fills a.
            d = c 'abc
            c = b
            b = a
            dir = abc

        Else

            ' Swapping b and c flips the winding, so the normal of the kept triangle, negated
            ' here, faces the origin; c keeps its value.
            d = b 'acb
            b = a
            dir = (-abc)

        End If

        nrPointsSimplex = 3

        ' Always returns False, so a collision can only be reported by the four-point stage in
        ' ContainsOrigin.
        Return False

    End Function

End Class
End Namespace
