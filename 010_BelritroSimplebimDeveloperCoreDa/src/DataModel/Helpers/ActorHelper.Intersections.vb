#Region " Imports "

Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

#End Region

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        '''     Calculates the intersection point of two lines in the XY plane
        ''' </summary>
        ''' <param name="L1P1"> The first point of the first line </param>
        ''' <param name="L1P2"> The second point of the first line </param>
        ''' <param name="L2P1"> The first point of the second line </param>
        ''' <param name="L2P2"> The second point of the second line </param>
        ''' <param name="checkSegments"> Set to true to check if the point belongs to both line segments </param>
        ''' <param name="IntersectionPoint"> Outputs the intersection point </param>
        ''' <returns> Returns -1 if the lines are parallel, -2 if they are collinear (the intersection point is set to L2P2), 0 if the segments do not intersect, 1 if they intersect </returns>
        ''' <remarks>
        ''' The intersection point of two lines (L1P1, L1P2) and (L2P1, L2P2):
        ''' L1 = P1 + t(P2 - P1)
        ''' L2 = Q1 + u(Q2 - Q1)
        ''' we have to solve t and u such that L1 = L2
        ''' we can do this by solving the 2 equations:
        ''' x1 + t(x2 - x1) = x3 + u(x4 - x3)
        ''' y1 + t(y2 - y1) = y3 + u(y4 - y3)
        ''' </remarks>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Shared Function TryGetLinesIntersectionPoint(L1P1 As Vector3, L1P2 As Vector3, L2P1 As Vector3, L2P2 As Vector3, checkSegments As Boolean, ByRef IntersectionPoint As Vector3) As Integer

            ' t and u are numerators of Cramer's rule and b is the shared denominator; for
            ' (0,0)-(2,2) against (0,2)-(2,0) they give t=-4, u=-4, b=-8, so t=u=0.5 and the point
            ' is (1,1).
            Dim t As Double = (((L1P1.Y - L2P1.Y) * (L2P2.X - L2P1.X)) - ((L1P1.X - L2P1.X) * (L2P2.Y - L2P1.Y)))

            Dim u As Double = ((L1P1.Y - L2P1.Y) * (L1P2.X - L1P1.X) - (L1P1.X - L2P1.X) * (L1P2.Y - L1P1.Y))

            Dim b As Double = ((L1P2.X - L1P1.X) * (L2P2.Y - L2P1.Y) - (L1P2.Y - L1P1.Y) * (L2P2.X - L2P1.X))

            Dim tempResult As Vector3 = New Vector3()

            ' Only an exactly zero determinant counts as parallel; nearly parallel lines still
            ' divide and can give very large t and u.
            If b = 0.0R Then

                ' Both numerators vanish only when the lines overlap; L2P2 is then returned
                ' without the segment check.
                If t = 0.0R AndAlso u = 0.0R Then
                    IntersectionPoint = L2P2
                    Return -2 'Collinear lines
                Else
                    ' IntersectionPoint is left unchanged here and when the segment check fails.
                    Return -1 'Parallel lines
                End If

            End If

            t /= b
            u /= b

            If checkSegments Then

                If Not (t >= 0.0R AndAlso t <= 1.0R AndAlso u >= 0.0R AndAlso u <= 1.0R) Then
                    Return 0
                End If

            End If

            tempResult.X = L1P1.X + t * (L1P2.X - L1P1.X)
            tempResult.Y = L1P1.Y + t * (L1P2.Y - L1P1.Y)
            tempResult.Z = 0.0R

            IntersectionPoint = tempResult
            Return 1

        End Function


        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Function isLeft(ByVal P0 As Vector3, ByVal P1 As Vector3, ByVal P2 As Vector3) As Double
            ' Twice the signed area of P0, P1, P2 in XY: positive when P2 lies left of P0->P1. For
            ' (0,0), (1,0), (0,1) it is 1.
            Return ((P1.x - P0.x) * (P2.y - P0.y) - (P2.x - P0.x) * (P1.y - P0.y))
        End Function

        ''' <summary>
        '''     Calculate the line on plane intersection
        ''' </summary>
        ''' <param name="lineStartPoint"> Line start point </param>
        ''' <param name="lineEndPoint"> Line end point </param>
        ''' <param name="planeNormal"> Plane normal direction </param>
        ''' <param name="planePoint"> Point on the plane </param>
        ''' <param name="t"> Outputs the line parameter of the intersection point </param>
        ''' <param name="intersectionPoint"> Outputs the intersection point </param>
        ''' <returns> Returns true if the line segment intersects the plane </returns>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Shared Function TryGetPlaneLineIntersection(lineStartPoint As Vector3, lineEndPoint As Vector3, planeNormal As Vector3, planePoint As Vector3, ByRef t As Double, ByRef intersectionPoint As Vector3) As Boolean

            Dim epsilon As Double = 0.000001
            Dim tempResult As Vector3 = New Vector3()

            Dim lineDirection As Vector3 = lineEndPoint - lineStartPoint
            ' D measures the plane's offset from the start point along the normal, so t = D / N is
            ' a fraction of the segment.
            Dim D As Double = planeNormal * planePoint - (planeNormal.x * lineStartPoint.x + planeNormal.y * lineStartPoint.y + planeNormal.z * lineStartPoint.z)

            Dim N As Double = planeNormal.x * lineDirection.x + planeNormal.y * lineDirection.y + planeNormal.z * lineDirection.z

            Dim absN As Double
            If N < 0.0R Then
                absN = -N
            Else
                absN = N
            End If

            ' The parallel test scales with |D|; when the start point lies on the plane the
            ' tolerance is 0 and only an exact N of 0 counts as parallel.
            Dim tolerance As Double
            If D < 0.0R Then
                tolerance = -D * epsilon
            Else
                tolerance = D * epsilon
            End If

            If absN <= tolerance Then 'the line is parallel with the plane
                ' Double.MaxValue marks "no crossing" for callers that read t.
                t = Double.MaxValue
                Return False
            End If

            ' For normal (0,0,1), plane point (0,0,5) and segment (0,0,0)-(0,0,10): D=5, N=10,
            ' t=0.5, point (0,0,5).
            t = D / N

            tempResult.X = lineStartPoint.X + t * lineDirection.X
            tempResult.Y = lineStartPoint.Y + t * lineDirection.Y
            tempResult.Z = lineStartPoint.Z + t * lineDirection.Z

            ' Only crossings between the endpoints count; otherwise t is still set but
            ' intersectionPoint keeps its old value.
            If t >= 0.0R AndAlso t <= 1.0R Then
                intersectionPoint = tempResult
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        '''     Calculate the ray on plane intersection
        ''' </summary>
        ''' <param name="rayVector"> ray direction vector </param>
        ''' <param name="rayPoint"> Point of the ray </param>
        ''' <param name="planeNormal"> Plane normal direction </param>
        ''' <param name="planePoint"> Point on the plane </param>
        ''' <param name="checkDirection"> Set to true to ignore intersections behind the ray point </param>
        ''' <param name="t"> Outputs the ray parameter of the intersection point </param>
        ''' <param name="intersectionPoint"> Outputs the intersection point </param>
        ''' <returns> Returns true if the ray intersects the plane </returns>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Shared Function TryGetPlaneRayIntersection(rayVector As Vector3, rayPoint As Vector3, planeNormal As Vector3, planePoint As Vector3, checkDirection As Boolean, ByRef t As Double, ByRef intersectionPoint As Vector3) As Boolean

            Dim epsilon As Double = 0.000001
            Dim tempResult As Vector3 = New Vector3()

            Dim T1 As Double = -(planeNormal * (rayPoint - planePoint))
            Dim Denom As Double = planeNormal * rayVector

            Dim absDenom As Double
            If Denom < 0.0R Then
                absDenom = -Denom
            Else
                absDenom = Denom
            End If

            Dim tolerance As Double
            If T1 < 0.0R Then
                tolerance = -T1 * epsilon
            Else
                tolerance = T1 * epsilon
            End If

            If absDenom <= tolerance Then 'Check, if the ray is almost parallel with the plane
                t = Double.MaxValue
                Return False
            End If

            ' t is in units of rayVector's length and has no upper bound; a negative t lies behind
            ' rayPoint.
            t = T1 / Denom

            If checkDirection AndAlso t < 0.0R Then
                Return False
            End If

            tempResult.X = rayPoint.X + t * rayVector.X
            tempResult.Y = rayPoint.Y + t * rayVector.Y
            tempResult.Z = rayPoint.Z + t * rayVector.Z

            intersectionPoint = tempResult
            Return True
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Function CollisionDetection(box1 As List(Of Face), box2 As List(Of Face)) As Boolean
            Dim dir As New Vector3(1, 1, 1),
                a As New Vector3(),
                b As New Vector3(),
                c As New Vector3(),
                d As New Vector3()

            Dim numVert As Integer = 0
            ' Support points are taken from both face sets in the current search direction.
            c = support(box1, box2, dir)


            dir = -c
            b = support(box1, box2, dir)


            If b.Dot(dir) < 0 Then
                Return False
                'If the point is not in the direction of the origin, then, there is no collision
            End If

            ' The direction is perpendicular to both c-b and the vector from b to the origin.
            dir = (c - b).Cross(-b)


            ' Two points, b and c, are held; each new a extends the simplex.
            numVert = 2
            ' The search is capped at 50 steps and reports no collision if neither exit is
            ' reached.
            For i As Integer = 0 To 49
                a = support(box1, box2, dir)

                If (a.Dot(dir) < 0) Then
                    Return False 'no collision
                End If


                If (ContainsOrigin(a, b, c, d, dir, numVert)) Then
                    Return True 'collision
                End If

            Next

            Return False
        End Function


        ''' <summary>
        ''' Checks if the simplex contains the origin and updates the simplex and the search direction
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Function ContainsOrigin(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef d As Vector3,
                                   ByRef dir As Vector3, ByRef nrPointsSimplex As Integer) As Boolean
            ' Two stored points plus the new a form a triangle; three plus a form a tetrahedron.
            ' Other counts return False.
            If nrPointsSimplex = 2 Then
                Return triangle(a, b, c, d, nrPointsSimplex, dir)
            ElseIf nrPointsSimplex = 3 Then
                Return tetrahedron(a, b, c, d, nrPointsSimplex, dir)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Handles a line segment simplex A, B and updates the search direction towards the origin
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Function line(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef nrPointsSimplex As Integer, ByRef dir As Vector3) As Boolean
            Dim ab As Vector3, a0 As Vector3

            ab = b - a
            a0 = -a
            ' The double cross product is perpendicular to ab and points toward the origin.
            dir = ab.Cross(a0).Cross(ab)
            ' Points shift down so the next support point can become a.
            c = b
            b = a
            nrPointsSimplex = 2

            Return False
        End Function


        ''' <summary>
        ''' Checks a triangle simplex and mutates it to another simplex from lesser dimensions or a tetrahedron
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> _
        Public Function triangle(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef d As Vector3, ByRef nrPointsSimplex As Integer, ByRef dir As Vector3) As Boolean
            Dim ac As Vector3, ab As Vector3, abc As Vector3, a0 As Vector3

            a0 = -a
            ab = b - a
            ac = c - a
            abc = ab.Cross(ac)

            ' The origin lies outside edge ab, so c is dropped and the search continues from
            ' segment ab.
            If ((ab.Cross(abc) * a0) > 0) Then
                c = b
                b = a
                dir = ab.Cross(a0).Cross(ab)
                Return False
            End If

            ' The origin lies outside edge ac; b is replaced and segment ac is kept.
            If ((abc.Cross(ac) * a0) > 0) Then
                b = a
                dir = ac.Cross(a0).Cross(ac)
                Return False
            End If

            ' The origin is above or below the face. The points are reordered so the winding faces
            ' the origin before growing to a tetrahedron.
            If ((abc * a0) > 0) Then
                d = c
                c = b
                b = a
                dir = abc
            Else
                d = b
                b = a
                dir = -abc
            End If

            nrPointsSimplex = 3
            ' A triangle never reports a collision; only a tetrahedron can enclose the origin in
            ' 3D.
            Return False
        End Function


    End Class

End Namespace
