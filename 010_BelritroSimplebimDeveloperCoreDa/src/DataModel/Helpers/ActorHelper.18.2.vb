Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper


#Region "Geometry Methods"

    Public Sub GetOuterAndInnerBoundariesFromTriangles(triangles() As Integer, vertices() As Double, triangleCount As Integer, ByRef outerBoundary As List(Of Vertex3D), ByRef innerBoundaries As List(Of List(Of Vertex3D)))
        Dim outerBoundaryList As New List(Of Vertex3D)
        Dim innerBoundariesList As List(Of List(Of Vertex3D))

        Dim edges As List(Of Edge)
        Dim v0 As Vertex3D
        Dim v1 As Vertex3D
        Dim v2 As Vertex3D
        Dim newEdge As Edge
        Dim isClosedLoop As Boolean
        Dim startPoint As Vertex3D
        Dim expectedVertexCount As Integer
        Dim faceVertices As List(Of Vertex3D)

        'Füllen der Edges-Liste
        edges = New List(Of Edge)
        innerBoundariesList = New List(Of List(Of Vertex3D))

        ' Each vertex takes 6 doubles in vertices; only the first three are read as X, Y, Z.
        For i As Integer = 0 To triangleCount - 1 Step 3
            v0 = New Vertex3D(vertices(triangles(i) * 6), vertices(triangles(i) * 6 + 1), vertices(triangles(i) * 6 + 2))
            v1 = New Vertex3D(vertices(triangles(i + 1) * 6), vertices(triangles(i + 1) * 6 + 1), vertices(triangles(i + 1) * 6 + 2))
            v2 = New Vertex3D(vertices(triangles(i + 2) * 6), vertices(triangles(i + 2) * 6 + 1), vertices(triangles(i + 2) * 6 + 2))

            '1. Edge
            newEdge = New Edge(v0, v1)

            ' An edge already in the list is removed instead of added, so edges that Edge equality
            ' matches between two triangles drop out and the unshared ones remain.
            If edges.Contains(newEdge) Then
                edges.Remove(newEdge)
            Else
                edges.Add(newEdge)
            End If

            '2. Edge
            newEdge = New Edge(v1, v2)

            If edges.Contains(newEdge) Then
                edges.Remove(newEdge)
            Else
                edges.Add(newEdge)
            End If

            '3. Edge
            newEdge = New Edge(v2, v0)

            If edges.Contains(newEdge) Then
                edges.Remove(newEdge)
            Else
                edges.Add(newEdge)
            End If
        Next

        Dim minimalIndex As Integer = 0
        ' At least one unshared edge must remain; an empty list throws here.
        Dim minimalEdge As Edge = edges(0)

        For iVertex As Integer = 1 To edges.Count - 1 Step 1
            If minimalEdge.CompareTo(edges(iVertex)) > 0 Then
                minimalEdge = edges(iVertex)
                minimalIndex = iVertex
            End If
        Next

        startPoint = minimalEdge.Point2
        ' The outer chain stops once its point count equals the number of unshared edges, counted
        ' before the start edge is removed.
        expectedVertexCount = edges.Count

        'Punktliste initial der Ausgangsgrenze hinzufügen
        outerBoundaryList.Add(minimalEdge.Point1)
        outerBoundaryList.Add(minimalEdge.Point2)
        edges.Remove(minimalEdge)

        isClosedLoop = True

        ' A pass may extend the chain several times, because edges are scanned in list order and
        ' startPoint moves with each match.
        Do While isClosedLoop AndAlso outerBoundaryList.Count <> expectedVertexCount
            Dim remainingEdges As List(Of Edge) = New List(Of Edge)
            isClosedLoop = False

            For Each currentEdge As Edge In edges
                If startPoint = currentEdge.Point1 Then
                    outerBoundaryList.Add(currentEdge.Point2)
                    startPoint = currentEdge.Point2
                    remainingEdges.Add(currentEdge)
                    isClosedLoop = True
                ElseIf startPoint = currentEdge.Point2 Then
                    outerBoundaryList.Add(currentEdge.Point1)
                    startPoint = currentEdge.Point1
                    remainingEdges.Add(currentEdge)
                    isClosedLoop = True
                End If
            Next

            ' Used edges are removed only after the pass, since the list cannot change while For
            ' Each walks it.
            For Each currentEdge As Edge In remainingEdges
                edges.Remove(currentEdge)
            Next
        Loop

        If edges.Count > 0 Then
            faceVertices = New List(Of Vertex3D)
            isClosedLoop = True
            startPoint = edges(0).Point2
            expectedVertexCount = edges.Count - 1
            faceVertices.Add(edges(0).Point1)
            faceVertices.Add(edges(0).Point2)
            edges.Remove(edges(0))

            Do While isClosedLoop AndAlso edges.Count > 0
                Dim usedEdges As List(Of Edge) = New List(Of Edge)
                isClosedLoop = False

                For Each currentEdge As Edge In edges
                    If startPoint = currentEdge.Point1 Then
                        faceVertices.Add(currentEdge.Point2)
                        startPoint = currentEdge.Point2
                        usedEdges.Add(currentEdge)
                        isClosedLoop = True
                    ElseIf startPoint = currentEdge.Point2 Then
                        faceVertices.Add(currentEdge.Point1)
                        startPoint = currentEdge.Point1
                        usedEdges.Add(currentEdge)
                        isClosedLoop = True
                    End If
                Next

                For Each currentEdge As Edge In usedEdges
                    edges.Remove(currentEdge)
                Next

                ' A chain is kept as a hole only when no edge extended it or no edges are left,
                ' and only with more than two points.
                If isClosedLoop = False OrElse edges.Count = 0 Then
                    If faceVertices.Count > 2 Then
                        innerBoundariesList.Add(faceVertices)
                        faceVertices = New List(Of Vertex3D)
                    End If
                End If
            Loop
        End If

        outerBoundary = outerBoundaryList
        innerBoundaries = innerBoundariesList

    End Sub

    Public Function GetConvexHull(surfaces As List(Of Surface)) As List(Of Vertex3D)
        Dim hull As List(Of Vertex3D)
        Dim lowestPoint As Double
        Dim lowestPointIndex As Integer
        'Ermitteln Point mit kleinsten Y-Wert
        Dim pointList As New List(Of Vertex3D)
        ' Every point is flattened to Z = 0, so points differing only in height count once.
        pointList = ExtractPointsFromSurfacesList(surfaces)
        Dim lowestPointOfConvexhullList As Vertex3D
        lowestPointOfConvexhullList = Nothing

        Dim n As Integer = pointList.Count - 1
        Dim polygon(n) As Double

        For i As Integer = 0 To n
            polygon(i) = pointList(i).Y
        Next


        ' pointList must not be empty; Min on an empty array throws InvalidOperationException.
        lowestPoint = polygon.Min

        ' Exit For leaves lowestPointIndex on the first point with the smallest Y, so ties go to
        ' the earliest point.
        For lowestPointIndex = 0 To n
            'Erkennen des ersten Punkts
            If pointList(lowestPointIndex).Y = lowestPoint Then
                lowestPointOfConvexhullList = pointList(lowestPointIndex)
                Exit For
            End If

        Next

        Dim sortedPointList As List(Of Vertex3D) = StartSearchingForLineLoopStartingAtThePoint(pointList, lowestPointOfConvexhullList, lowestPointIndex)

        hull = New List(Of Vertex3D)

        hull = ConvertPointListToHullList(sortedPointList)
        Return hull
    End Function

    Private Function ExtractPointsFromSurfacesList(surfaces As List(Of Surface)) As List(Of Vertex3D)
        Dim pointList As New List(Of Vertex3D)

        For Each surface As Surface In surfaces
            For Each triangle As Triangle3DWithNormals In surface.Triangles
                AddUniquePoint(pointList, triangle.Vertex1)
                AddUniquePoint(pointList, triangle.Vertex2)
                AddUniquePoint(pointList, triangle.Vertex3)
            Next
        Next

        Return pointList
    End Function
    Private Shared Sub AddUniquePoint(pointList As List(Of Vertex3D), vertex As Vertex3DWithNormal)
        Dim point As New Vertex3D(vertex.X, vertex.Y, 0)

        If Not pointList.Contains(point) Then
            pointList.Add(point)
        End If
    End Sub

    Private Function StartSearchingForLineLoopStartingAtThePoint(ByRef unsortedPointList As List(Of Vertex3D), lowestPointOfConvexhullList As Vertex3D, lowestPointIndex As Integer) As List(Of Vertex3D)
        Dim pointListWithFirstPointFirst As New List(Of Vertex3D)
        pointListWithFirstPointFirst.Add(lowestPointOfConvexhullList)

        For i As Integer = 0 To lowestPointIndex - 1
            pointListWithFirstPointFirst.Add(unsortedPointList(i))

        Next
        For i As Integer = lowestPointIndex + 1 To unsortedPointList.Count - 1
            pointListWithFirstPointFirst.Add(unsortedPointList(i))
        Next

        ' Sorting starts at index 1 so the lowest point stays first as the fixed start.
        pointListWithFirstPointFirst.Sort(1, pointListWithFirstPointFirst.Count - 1, New VertexWithNextAndPreviousCalculator(Of Vertex3D)(
        AddressOf SortVertices))
        Return pointListWithFirstPointFirst
    End Function

    ''' <summary>
    ''' points holds flat X, Y, Z triples; fewer than three values, or a length not divisible by 3,
    ''' throws.
    ''' </summary>
    Public Shared Function IsClockWisePolygon3D(points() As Double) As Boolean
        Dim p1x As Double = points(0)
        Dim p1y As Double = points(1)
        Dim p1z As Double = points(2)

        Dim v0 As New Vector3(p1x, p1y, p1z)
        Dim lastVector As New Vector3(p1x, p1y, p1z)

        Dim value As Double = 0

        For i As Integer = 3 To points.Length - 1 Step 3
            Dim x As Double = points(i)
            Dim y As Double = points(i + 1)
            Dim z As Double = points(i + 2)

            Dim currentVector = New Vector3(x, y, z)

            Dim result As Vector3 = currentVector - lastVector

            ' Each edge scores +1 when its direction has a positive dot product with the first
            ' point's vector, otherwise -1; a zero dot product counts as -1.
            If ((result.Dot(v0)) > 0) Then
                value += 1
            Else
                value -= 1
            End If

            lastVector = New Vector3(x, y, z)

        Next

        ' The closing edge from the last point back to the first is scored too. For
        ' (1,0,0),(2,0,0) the first edge gives +1 and the closing edge -1, so the sum is 0.
        Dim result2 As Vector3 = lastVector - v0

        If ((result2.Dot(v0)) > 0) Then
            value += 1
        Else
            value -= 1
        End If

        ' A sum of zero returns False.
        If value > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsClockWisePolygon2D(points() As Double, pointsHaveZ As Boolean) As Boolean

        Return IsClockwiseHelper(points, pointsHaveZ, False)
    End Function

#End Region

End Class
End Namespace
