' Two simplification passes over a closed polygon stored as a flat Double array of vertices, each
' holding three coordinates and optionally three normal components, so the stride is 3 or 6. Both
' methods copy kept vertices into a list of Vector3, with each point followed by its normal when
' normals are present. They walk the interior vertices, testing each against the last kept vertex
' and the next original vertex, then test the last and first vertices across the wrap-around.
' Finally they flatten the list into a new array. The methods share no state.
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

#Region "Decimation"

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Function MergeNearPointsWithinPolygonPerpendicularDistance(ByVal polygon As Double(), hasNormals As Boolean, tolerance As Double) As Double()
        ' Squaring the tolerance lets it be compared directly with squared distances, so no square
        ' roots are needed; a tolerance of 0.01 becomes 0.0001.
        Dim tol As Double = tolerance * tolerance
        Dim step_ As Integer = 0
        Dim vectorStep As Integer = 0

        Dim newPointSequence As Double()

        Dim previousPoint As Vector3
        Dim currentPoint As Vector3
        Dim nextPoint As Vector3

        Dim firstPoint As Vector3
        Dim secondPoint As Vector3

        Dim index As Integer
        Dim position As Integer
        Dim vertexIndex As Integer

        Dim newVertices As New List(Of Vector3)

        If hasNormals Then
            step_ = 6
            vectorStep = 2
        Else
            step_ = 3
            vectorStep = 1
        End If

        ' The floating-point division gives the vertex count. A polygon of three or fewer
        ' vertices, such as 18 values with normals, is returned as the same array instance.
        If polygon.Length / step_ <= 3 Then
            Return polygon
        End If

        previousPoint = New Vector3(polygon(0), polygon(1), polygon(2))
        firstPoint = New Vector3(polygon(0), polygon(1), polygon(2))
        ' This is the original second vertex, not necessarily a kept one. It is used only by the
        ' final test, which decides whether the first vertex is redundant.
        secondPoint = Nothing

        If hasNormals Then
            secondPoint = New Vector3(polygon(6), polygon(7), polygon(8))
        Else
            secondPoint = New Vector3(polygon(3), polygon(4), polygon(5))
        End If

        newVertices.Add(previousPoint)

        If hasNormals Then
            newVertices.Add(New Vector3(polygon(3), polygon(4), polygon(5)))
        End If

        index = step_
        currentPoint = Nothing
        nextPoint = Nothing

        ' Each step also reads the following vertex, so the loop covers vertices 1 through n-2,
        ' and nextPoint ends up holding the last vertex. For 15 values without normals, index
        ' takes the values 3, 6 and 9.
        Do While index < polygon.Length - step_
            currentPoint = New Vector3(polygon(index), polygon(index + 1), polygon(index + 2))
            nextPoint = New Vector3(polygon(index + step_), polygon(index + step_ + 1), polygon(index + step_ + 2))

            ' previousPoint advances only when a vertex is kept, so a run of dropped vertices is
            ' measured against the same anchor.
            If Not (Vector3.SquaredPerpendicularDistance(previousPoint, nextPoint, currentPoint) < tol) Then
                newVertices.Add(currentPoint)
                If hasNormals Then
                    newVertices.Add(New Vector3(polygon(index + 3), polygon(index + 4), polygon(index + 5)))
                End If
                previousPoint = currentPoint
            End If

            index += step_
        Loop

        ' The last vertex gets the same test, with the first vertex as its successor, which closes
        ' the ring.
        If Vector3.SquaredPerpendicularDistance(previousPoint, firstPoint, nextPoint) >= tol Then
            newVertices.Add(nextPoint)
            If hasNormals Then
                ' polygon.Length - step_ is the offset of the last vertex, so offsets +3 to +5 are
                ' its normal components.
                newVertices.Add(New Vector3(polygon(polygon.Length - step_ + 3), polygon(polygon.Length - step_ + 4), polygon(polygon.Length - step_ + 5)))
            End If
            previousPoint = nextPoint
        End If

        ' Removing index 1 before index 0 deletes the first vertex's normal and then its point,
        ' without shifting the point out of position 0.
        If Vector3.SquaredPerpendicularDistance(previousPoint, secondPoint, firstPoint) < tol Then
            If hasNormals Then
                newVertices.RemoveAt(1)
            End If
            newVertices.RemoveAt(0)
        End If

        ' Each list entry is one Vector3, either a point or a normal, so Count * 3 sizes the array
        ' for both layouts.
        newPointSequence = New Double(newVertices.Count * 3 - 1) {}

        position = 0
        vertexIndex = 0

        Do While vertexIndex < newVertices.Count
            Dim point As Vector3 = newVertices(vertexIndex)
            newPointSequence(position) = point.X
            position += 1
            newPointSequence(position) = point.Y
            position += 1
            newPointSequence(position) = point.Z
            position += 1

            If hasNormals Then
                Dim normal As Vector3 = newVertices(vertexIndex + 1)
                newPointSequence(position) = normal.X
                position += 1
                newPointSequence(position) = normal.Y
                position += 1
                newPointSequence(position) = normal.Z
                position += 1
            End If

            ' With normals, the list alternates point and normal, so stepping by 2 keeps each
            ' point at an even index.
            vertexIndex += vectorStep
        Loop

        Return newPointSequence
    End Function

    ''' <summary>
    ''' This mirrors the distance pass above. It judges each vertex by the angle between the
    ''' direction arriving from the last kept vertex and the direction leaving toward the next
    ''' original vertex.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Function RemoveSpikesWithinPolygon(ByVal polygon As Double(), hasNormals As Boolean, toleranceInRadians As Double) As Double()
        Dim step_ As Integer = 0
        Dim subVectorStep As Integer = 0
        Dim nonRemovedPoints As New List(Of Vector3)

        Dim currentPoint As Vector3
        Dim previousPoint As Vector3
        Dim nextPoint As Vector3

        Dim firstPoint As Vector3
        Dim secondPoint As Vector3

        Dim nextVector As Vector3
        Dim previousVector As Vector3

        Dim index As Integer
        Dim position As Integer
        Dim pointIndex As Integer
        Dim newPointSequence As Double()

        If hasNormals Then
            step_ = 6
            subVectorStep = 2
        Else
            step_ = 3
            subVectorStep = 1
        End If

        If polygon.Length / step_ <= 3 Then
            Return polygon
        End If

        previousPoint = New Vector3(polygon(0), polygon(1), polygon(2))
        firstPoint = New Vector3(polygon(0), polygon(1), polygon(2))
        secondPoint = Nothing

        If hasNormals Then
            secondPoint = New Vector3(polygon(6), polygon(7), polygon(8))
        Else
            secondPoint = New Vector3(polygon(3), polygon(4), polygon(5))
        End If

        nonRemovedPoints.Add(previousPoint)

        If hasNormals Then
            nonRemovedPoints.Add(New Vector3(polygon(3), polygon(4), polygon(5)))
        End If

        index = step_
        currentPoint = Nothing
        nextPoint = Nothing

        Do While index < polygon.Length - step_
            currentPoint = New Vector3(polygon(index), polygon(index + 1), polygon(index + 2))
            nextPoint = New Vector3(polygon(index + step_), polygon(index + step_ + 1), polygon(index + step_ + 2))

            previousVector = Vector3.Normalize(currentPoint - previousPoint)
            nextVector = Vector3.Normalize(nextPoint - currentPoint)

            ' A direction change below toleranceInRadians means the path continues nearly
            ' straight, so the vertex is dropped. For a square with an extra midpoint on one side,
            ' the midpoint's angle is near zero and it is removed, while the corners at about pi/2
            ' are kept.
            If Not (Vector3.AngleInRadians(previousVector, nextVector) < toleranceInRadians) Then
                nonRemovedPoints.Add(currentPoint)
                If hasNormals Then
                    nonRemovedPoints.Add(New Vector3(polygon(index + 3), polygon(index + 4), polygon(index + 5)))
                End If
                previousPoint = currentPoint
            End If

            index += step_
        Loop

        ' The incoming direction here starts at the last kept vertex and ends at the last
        ' vertex.
        previousVector = Vector3.Normalize(nextPoint - previousPoint)
        ' The outgoing direction of the last vertex points back to the first vertex, so the last
        ' vertex is kept only if the path bends there.
        nextVector = Vector3.Normalize(firstPoint - nextPoint)

        If Vector3.AngleInRadians(previousVector, nextVector) >= toleranceInRadians Then
            nonRemovedPoints.Add(nextPoint)
            If hasNormals Then
                nonRemovedPoints.Add(New Vector3(polygon(polygon.Length - step_ + 3), polygon(polygon.Length - step_ + 4), polygon(polygon.Length - step_ + 5)))
            End If
            previousPoint = nextPoint
        End If

        ' The first vertex's incoming direction starts at the last kept vertex, which may be the
        ' last vertex just added.
        previousVector = Vector3.Normalize(firstPoint - previousPoint)
        nextVector = Vector3.Normalize(secondPoint - firstPoint)

        If Vector3.AngleInRadians(previousVector, nextVector) < toleranceInRadians Then
            If hasNormals Then
                nonRemovedPoints.RemoveAt(1)
            End If
            nonRemovedPoints.RemoveAt(0)
        End If

        newPointSequence = New Double(nonRemovedPoints.Count * 3 - 1) {}

        position = 0
        pointIndex = 0

        Do While pointIndex < nonRemovedPoints.Count
            Dim point As Vector3 = nonRemovedPoints(pointIndex)
            newPointSequence(position) = point.X
            position += 1
            newPointSequence(position) = point.Y
            position += 1
            newPointSequence(position) = point.Z
            position += 1

            If hasNormals Then
                Dim normal As Vector3 = nonRemovedPoints(pointIndex + 1)
                newPointSequence(position) = normal.X
                position += 1
                newPointSequence(position) = normal.Y
                position += 1
                newPointSequence(position) = normal.Z
                position += 1
            End If

            pointIndex += subVectorStep
        Loop

        Return newPointSequence
    End Function

#End Region

End Class
End Namespace
