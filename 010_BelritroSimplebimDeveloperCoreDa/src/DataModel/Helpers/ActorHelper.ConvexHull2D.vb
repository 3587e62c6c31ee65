Namespace DataModel.Helpers

    ''' <summary>
    ''' Helps some basic functionalities related to Actor.
    ''' </summary>
    Partial Public NotInheritable Class ActorHelper
#Region " CONSTRUCTORS "

#End Region

#Region " PROPERTIES "

#End Region

#Region " METHODS "


#End Region

        ''' <summary>
        ''' Returns the actual rotation of tirangle ABC.
        ''' </summary>
        ''' <param name="A">First vertex of triangle ABC.</param>
        ''' <param name="B">Second vertex of triangle ABC.</param>
        ''' <param name="C">Third vertex of triangle ABC.</param>
        ''' <returns>Integer, normal sign of the xy projection of two vertical normals.</returns>
        ''' <remarks>Currently only works for the xy plane.</remarks>
        Function Orientation(A As DataCube.ReferenceGeometry.Vertex3D, B As DataCube.ReferenceGeometry.Vertex3D, C As DataCube.ReferenceGeometry.Vertex3D) As Integer
            Dim Ax, Ay As Double
            Dim Bx, By As Double

            Ax = B.X - A.X
            Bx = C.X - A.X
            Ay = B.Y - A.Y
            By = C.Y - A.Y

            Dim d As Double = Ax * By - Bx * Ay

            ' The cross product of AB and AC uses only X and Y. A counterclockwise turn returns
            ' -1, a clockwise turn 1, and a collinear one 0.
            If d > 0 Then Return -1
            If d < 0 Then Return 1

            Return 0

        End Function

        Private Function ConvexHullSlistCW(slist As List(Of DataCube.ReferenceGeometry.Vertex3D)) As List(Of DataCube.ReferenceGeometry.Vertex3D)
            Dim hullSlist As List(Of DataCube.ReferenceGeometry.Vertex3D)
            Dim i As Integer

            hullSlist = New List(Of DataCube.ReferenceGeometry.Vertex3D)

            ' Fewer than four points give back the input list itself, not a new list.
            If slist.Count < 4 Then Return slist '0, 1, 2 kodukrakrdee esetn nincs nullms terlet,

            hullSlist.Add(slist(0))

            hullSlist.Add(slist(1))

            For i = 2 To slist.Count - 1
                'belerlk bele

                Do Until hullSlist.Count < 2
                    ' The last hull point is dropped while the turn to the new point is clockwise
                    ' or the points are collinear, so only counterclockwise turns remain.
                    If Orientation(hullSlist(hullSlist.Count - 2), hullSlist(hullSlist.Count - 1), slist(i)) >= 0 Then
                        hullSlist.RemoveAt(hullSlist.Count - 1)
                    Else
                        Exit Do

                    End If

                Loop

                hullSlist.Add(slist(i))

            Next

            Return hullSlist

        End Function

        ''' <summary>
        ''' Returns the clockwise point order of the polygon.
        ''' </summary>
        ''' <param name="points">Polygon boundary as double array of x,y values per point, optionally followed by z and normal values.</param>
        ''' <param name="pointsHaveZ">True if every point has a z value.</param>
        ''' <param name="hasNormals">True if every 3D point has normal values.</param>
        ''' <returns>Logical true if the polygon is clockwise.</returns>
        ''' <remarks></remarks>
        <Runtime.CompilerServices.MethodImplAttribute(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
        Public Shared Function IsClockWisePolygon2D(ByVal points() As Double, ByVal pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Boolean
            Dim i As Integer

            Dim increment As Integer
            Dim dblSum As Double
            Dim dblXA As Double
            Dim dblYA As Double


            'Default method is extremely fast but it might yield false results in complex polygon.
            i = 0
            increment = 0

            ' The stride is 2 for x,y, 3 with z, and 6 with z plus normals. The array length must
            ' be a multiple of the stride, or points(i + 1) can fall out of range.
            If Not pointsHaveZ Then
                i = 2
                increment = 2
            ElseIf Not hasNormals Then
                i = 3
                increment = 3
            Else
                i = 6
                increment = 6
            End If


            dblSum = 0.0
            dblXA = points(0)
            dblYA = points(1)
            Do While i < points.Length
                ' The term (x2 - x1) * (y2 + y1) summed over every edge is twice the signed area
                ' with its sign flipped. A positive sum means clockwise with y pointing up. For
                ' (0,0),(0,1),(1,1),(1,0) the edges give 0 + 2 + 0 + 0 = 2, so the result is True.
                dblSum += (points(i) - dblXA) * (points(i + 1) + dblYA)
                dblXA = points(i)
                dblYA = points(i + 1)
                i += increment
            Loop
            ' The closing edge back to the first point is added only when the polygon is not
            ' already closed. A repeated first point would add zero anyway.
            If points(0) <> dblXA OrElse points(1) <> dblYA Then
                dblSum += (points(0) - dblXA) * (points(1) + dblYA)
            End If
            ' A degenerate or collinear polygon sums to 0 and counts as not clockwise.
            If (dblSum > 0) Then
                Return True
            Else
                Return False
            End If

        End Function




        Private Shared Function Reverse(ByVal p1 As Object, ByVal p2 As Boolean) As Double()

            Return ActorHelper.Reverse(p1, p2, False)

        End Function

        Private Shared Function Reverse(ByVal p1 As Object, ByVal p2 As Boolean, ByVal p3 As Boolean) As Double()

            Dim x As Double()
            Dim index As Integer
            Dim j As Integer
            Dim increment As Integer

            increment = 2
            If p2 Then
                increment = 3

                ' p3 widens the stride only when p2 is True.
                If p3 Then
                    increment = 6

                End If

            End If

            j = 0
            x = New Double(DirectCast(p1, Array).Length - 1) {}
            ' Points are copied from the last to the first as whole blocks, so z and normals stay
            ' with their point. With stride 2, [1,2,3,4,5,6] becomes [5,6,3,4,1,2].
            index = DirectCast(p1, Array).Length - increment
            Do While index >= 0
                x(j) = DirectCast(p1, Double())(index)
                x(j + 1) = DirectCast(p1, Double())(index + 1)
                If p2 Then
                    x(j + 2) = DirectCast(p1, Double())(index + 2)
                    If p3 Then
                        x(j + 3) = DirectCast(p1, Double())(index + 3)
                        x(j + 4) = DirectCast(p1, Double())(index + 4)
                        x(j + 5) = DirectCast(p1, Double())(index + 5)
                    End If
                End If
                j += increment
                index -= increment
            Loop

            Return x

        End Function

#Region " POLYGON METHODS "

#End Region

    End Class

End Namespace
