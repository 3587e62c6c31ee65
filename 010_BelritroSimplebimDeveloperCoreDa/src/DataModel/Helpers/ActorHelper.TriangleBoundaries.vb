' Extracts boundary polylines from a flat triangle mesh, flattens mesh vertices onto the XY plane
' and tests the winding of a point list. The boundary routine first cancels every edge that is
' matched a second time, so only unpaired edges remain. It then takes the outer loop starting from
' the least remaining edge by CompareTo, and chains whatever edges are left into inner loops. The
' flattening function relies on its shared helper for de-duplication. The orientation test stands
' alone and shares no state with the other methods.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Decimator

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper
    ''' <summary>
    ''' Each entry of triangles is a vertex index, taken three at a time, and each vertex occupies
    ''' six doubles in vertices, of which only the first three are read as X, Y and Z. triangleCount
    ''' is compared with the position in triangles, so it acts as the number of index entries.
    ''' Results are returned through the two ByRef lists.
    ''' </summary>
    Public Sub GetOuterAndInnerBoundariesFromTriangles(triangles As Int32(), vertices As Double(), triangleCount As Integer, ByRef outerBoundary As List(Of Vertex3D), ByRef innerBoundaries As List(Of List(Of Vertex3D)))
        Dim tempOuterVertices As List(Of Vertex3D)
        Dim tempOuterEdges As List(Of Edge)
        Dim tempInnerBoundaries As List(Of List(Of Vertex3D))
        Dim triangleIndex As Integer
        Dim edgeIndex As Integer
        Dim firstLeftEdge As Edge
        Dim lastVertex As Vertex3D
        Dim edgeCount As Integer
        Dim foundEdge As Boolean
        Dim v0, v1, v2 As Vertex3D
        Dim edge0, edge1, edge2 As Edge
        Dim otherLeftEdges As List(Of Edge)
        Dim syncEdge As Edge
        Dim otherEdge As Edge
        Dim nextBoundary As List(Of Vertex3D)
        Dim tempNextBoundaryEdges As List(Of Edge)
        Dim nextBoundaryEdge As Edge
        Dim usedBoundaryEdge As Edge

        tempOuterVertices = New List(Of Vertex3D)
        tempOuterEdges = New List(Of Edge)
        tempInnerBoundaries = New List(Of List(Of Vertex3D))

        triangleIndex = 0
        While triangleIndex < triangleCount
            ' Index times six gives the start of that vertex's block, so index 2 reads
            ' vertices(12) to vertices(14).
            v0 = New Vertex3D(vertices(triangles(triangleIndex) * 6), vertices(triangles(triangleIndex) * 6 + 1), vertices(triangles(triangleIndex) * 6 + 2))
            v1 = New Vertex3D(vertices(triangles(triangleIndex + 1) * 6), vertices(triangles(triangleIndex + 1) * 6 + 1), vertices(triangles(triangleIndex + 1) * 6 + 2))
            v2 = New Vertex3D(vertices(triangles(triangleIndex + 2) * 6), vertices(triangles(triangleIndex + 2) * 6 + 1), vertices(triangles(triangleIndex + 2) * 6 + 2))

            ' An edge whose equal is already listed is removed, otherwise added, so edges shared
            ' by two triangles cancel and the leftovers are taken as boundary edges.
            edge0 = New Edge(v0, v1)
            If tempOuterEdges.Contains(edge0) Then
                tempOuterEdges.Remove(edge0)
            Else
                tempOuterEdges.Add(edge0)
            End If
            edge1 = New Edge(v1, v2)
            If tempOuterEdges.Contains(edge1) Then
                tempOuterEdges.Remove(edge1)
            Else
                tempOuterEdges.Add(edge1)
            End If
            edge2 = New Edge(v2, v0)
            If tempOuterEdges.Contains(edge2) Then
                tempOuterEdges.Remove(edge2)
            Else
                tempOuterEdges.Add(edge2)
            End If

            triangleIndex += 3
        End While

        ' find the first edge of the outer boundary
        edgeIndex = 1
        ' The walk starts from the least edge by CompareTo. An empty edge list, as from no
        ' triangles, makes this indexing throw ArgumentOutOfRangeException.
        firstLeftEdge = tempOuterEdges(0)
        While edgeIndex < tempOuterEdges.Count
            If firstLeftEdge.CompareTo(tempOuterEdges(edgeIndex)) > 0 Then
                firstLeftEdge = tempOuterEdges(edgeIndex)
            End If
            edgeIndex += 1
        End While

        lastVertex = firstLeftEdge.Point1
        edgeCount = tempOuterEdges.Count
        ' Point2 is stored before Point1 so that the walk continues from Point1, the value held in
        ' lastVertex.
        tempOuterVertices.Add(firstLeftEdge.Point2)
        tempOuterVertices.Add(firstLeftEdge.Point1)
        tempOuterEdges.Remove(firstLeftEdge)

        ' For a square outline with four edges, the seed gives two vertices and two chained edges
        ' bring the count to four. The closing edge is then never consumed and stays in the list.
        foundEdge = True
        ' A pass may chain several edges, since lastVertex moves during the loop. The walk stops
        ' when a pass finds no connected edge or when the vertex count reaches the number of
        ' boundary edges found, checked also before each append.
        While foundEdge AndAlso tempOuterVertices.Count <> edgeCount
            otherLeftEdges = New List(Of Edge)
            foundEdge = False

            For Each syncEdge In tempOuterEdges
                ' Stops mid-pass so the vertex count can never exceed the number of boundary
                ' edges.
                If tempOuterVertices.Count = edgeCount Then Exit For
                If lastVertex = syncEdge.Point2 Then
                    tempOuterVertices.Add(syncEdge.Point1)
                    lastVertex = syncEdge.Point1
                    otherLeftEdges.Add(syncEdge)
                    foundEdge = True
                ElseIf lastVertex = syncEdge.Point1 Then
                    tempOuterVertices.Add(syncEdge.Point2)
                    lastVertex = syncEdge.Point2
                    otherLeftEdges.Add(syncEdge)
                    foundEdge = True
                End If
            Next

            ' Used edges are removed only after the For Each ends, because changing tempOuterEdges
            ' during its enumeration would throw InvalidOperationException.
            For Each otherEdge In otherLeftEdges
                tempOuterEdges.Remove(otherEdge)
            Next
        End While

        ' Unlike the outer walk, inner chaining has no vertex cap, so a closed loop repeats its
        ' start vertex. For a hole with edges A-B, C-A and B-C, chaining from [B, A] gives [B, A,
        ' C, B].
        If tempOuterEdges.Count > 0 Then
            ' create next boundary
            nextBoundary = New List(Of Vertex3D)
            foundEdge = True
            lastVertex = tempOuterEdges(0).Point1
            edgeCount = tempOuterEdges.Count - 1
            nextBoundary.Add(tempOuterEdges(0).Point2)
            nextBoundary.Add(tempOuterEdges(0).Point1)
            tempOuterEdges.Remove(tempOuterEdges(0))

            While foundEdge AndAlso tempOuterEdges.Count > 0
                tempNextBoundaryEdges = New List(Of Edge)
                foundEdge = False

                For Each nextBoundaryEdge In tempOuterEdges
                    If lastVertex = nextBoundaryEdge.Point2 Then
                        nextBoundary.Add(nextBoundaryEdge.Point1)
                        lastVertex = nextBoundaryEdge.Point1
                        tempNextBoundaryEdges.Add(nextBoundaryEdge)
                        foundEdge = True
                    ElseIf lastVertex = nextBoundaryEdge.Point1 Then
                        nextBoundary.Add(nextBoundaryEdge.Point2)
                        lastVertex = nextBoundaryEdge.Point2
                        tempNextBoundaryEdges.Add(nextBoundaryEdge)
                        foundEdge = True
                    End If
                Next

                ' remove boundary edges from edges
                For Each usedBoundaryEdge In tempNextBoundaryEdges
                    tempOuterEdges.Remove(usedBoundaryEdge)
                Next

                ' A boundary ends when a pass finds no connected edge or no edges are left. The
                ' next one is then seeded from the first remaining edge.
                If Not foundEdge OrElse tempOuterEdges.Count = 0 Then
                    ' Lists of only two vertices are dropped, such as the outer walk's unconsumed
                    ' closing edge when nothing else touches it.
                    If nextBoundary.Count > 2 Then
                        tempInnerBoundaries.Add(nextBoundary)
                        nextBoundary = New List(Of Vertex3D)
                    End If
                    If tempOuterEdges.Count > 0 Then
                        nextBoundary = New List(Of Vertex3D)
                        lastVertex = tempOuterEdges(0).Point1
                        nextBoundary.Add(tempOuterEdges(0).Point2)
                        nextBoundary.Add(tempOuterEdges(0).Point1)
                        tempOuterEdges.Remove(tempOuterEdges(0))
                        foundEdge = True
                    End If
                End If
            End While
        End If

        outerBoundary = tempOuterVertices

        innerBoundaries = tempInnerBoundaries
    End Sub


    ''' <summary>
    ''' Collects every triangle vertex of all surfaces projected to Z = 0, each distinct XY position
    ''' once, in first-seen order.
    ''' </summary>
    Private Function GetVerticesOnXY(ByVal surfaces As List(Of Surface)) As List(Of Vertex3D)
        Dim tempVertices As New List(Of Vertex3D)
        ' sort out duplicated vertices
        For Each surface As Surface In surfaces

            For Each triangle As Triangle3DWithNormals In surface.Triangles

                AddNewVertexIfItDoesntExist(tempVertices, triangle.Vertex1)
                AddNewVertexIfItDoesntExist(tempVertices, triangle.Vertex2)
                AddNewVertexIfItDoesntExist(tempVertices, triangle.Vertex3)

            Next

        Next
        Return tempVertices
    End Function
    Private Shared Sub AddNewVertexIfItDoesntExist(tempVertices As List(Of Vertex3D), vertex As Vertex3DWithNormal)
        ' Z is zeroed before the lookup, so (1, 2, 5) and (1, 2, 7) both become (1, 2, 0) and are
        ' stored once. Contains scans the whole list, so the cost grows with the square of the
        ' vertex count.
        Dim vertexWithoutZ As New Vertex3D(vertex.X, vertex.Y, 0)
        If Not tempVertices.Contains(vertexWithoutZ) Then
            tempVertices.Add(vertexWithoutZ)
        End If
    End Sub


    ''' <summary>
    ''' points holds X, Y, Z triples, and its length must be at least three and a multiple of three
    ''' or indexing throws. Each consecutive pair of position vectors casts a vote by the sign of
    ''' its cross product Z. The result is True only when positive votes outnumber the rest.
    ''' </summary>
    Public Shared Function IsClockWisePolygon3D(points As Double()) As Boolean
        Dim isClockWise As Boolean = False
        Dim index As Integer
        Dim crossZ As Double
        Dim x0, y0, z0 As Double
        Dim previousVector As Vector3
        Dim firstVector As Vector3
        Dim x1, y1, z1 As Double
        Dim nextVector As Vector3

        index = 3
        crossZ = 0.0
        x0 = points(0)
        y0 = points(1)
        z0 = points(2)
        previousVector = New Vector3(x0, y0, z0)
        firstVector = New Vector3(x0, y0, z0)

        While index < points.Length
            x1 = points(index)
            y1 = points(index + 1)
            z1 = points(index + 2)
            nextVector = New Vector3(x1, y1, z1)

            index = index + 3

            ' Only X and Y affect this Z component, and a zero value counts as a negative vote.
            If Vector3.CrossProduct(previousVector, nextVector).Z > 0.0 Then
                crossZ += 1
            Else
                crossZ -= 1
            End If

            previousVector = nextVector
        End While

        ' The closing pair from the last point back to the first is voted only when the list does
        ' not already repeat its first point at the end.
        If previousVector.X <> firstVector.X OrElse previousVector.Y <> firstVector.Y OrElse previousVector.Z <> firstVector.Z Then
            If Vector3.CrossProduct(previousVector, firstVector).Z > 0.0 Then
                crossZ += 1
            Else
                crossZ -= 1
            End If
        End If

        ' For (1,0,0), (0,1,0), (-1,0,0) the votes are +1, +1 and, for the zero closing cross, -1.
        ' That totals 1, so the result is True.
        If (crossZ > 0.0) Then
            isClockWise = True
        End If

        Return isClockWise
    End Function


End Class
End Namespace
