' Snaps nearby vertices of many actors' faces onto a shared position. The first pass joins every
' face's bounding box into one volume. The second pass tags each vertex with its actor key, face
' index and vertex index, and stores it both in an octree over that volume and in a dictionary.
' The third pass takes each vertex not yet handled as an anchor, queries neighbours within
' tolerance, and overwrites neighbours on other faces with the position, and optionally the
' normal, returned for the anchor. mergedVertices is shared across passes and keeps a vertex from
' being moved twice.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

' Members of ActorHelper.MergeNearPointsRadial.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Keys of actorsWithFaces are the HostID values of the vertices, and list positions are their
    ''' FaceID values; tolerance is used both to build the octree and as the search radius.
    ''' </summary>
    Public Shared Sub MergeNearNeigbours(ByVal hasNormals As Boolean, ByVal mergeVertices As Boolean, ByVal tolerance As Double, ByRef actorsWithFaces As Dictionary(Of Integer, List(Of Face)))

        Dim xMin, yMin, zMin, xMax, yMax, zMax As Double
        ' Seeds the extents from the first face, so no sentinel values are needed. With no faces
        ' at all, the extents stay 0 and the box collapses to a point at the origin.
        Dim isFirstPoint As Boolean = True

        For Each actorWithFaces In actorsWithFaces
            For Each face In actorWithFaces.Value
                Dim aabb As AxisAlignedBoundingBox
                If isFirstPoint Then
                    isFirstPoint = False
                    aabb = ComputeFaceAABB(face)
                    xMax = aabb.XMax
                    yMax = aabb.YMax
                    zMax = aabb.ZMax
                    xMin = aabb.XMin
                    yMin = aabb.YMin
                    zMin = aabb.ZMin
                Else
                    aabb = ComputeFaceAABB(face)
                    If xMax < aabb.XMax Then
                        xMax = aabb.XMax
                    End If
                    If yMax < aabb.YMax Then
                        yMax = aabb.YMax
                    End If
                    If zMax < aabb.ZMax Then
                        zMax = aabb.ZMax
                    End If
                    If xMin > aabb.XMin Then
                        xMin = aabb.XMin
                    End If
                    If yMin > aabb.YMin Then
                        yMin = aabb.YMin
                    End If
                    If zMin > aabb.ZMin Then
                        zMin = aabb.ZMin
                    End If
                End If
            Next
        Next

        ' Built from the running minima and maxima. For example, faces spanning x 0..2 and 1..5
        ' give xMin 0 and xMax 5.
        Dim boundingVolume As New AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, yMax, zMax)

        ' The octree spans the combined box, so every vertex added below lies inside it.
        Dim vertexOctree As New Octree(boundingVolume, 50, tolerance)

        Dim vertices As New Dictionary(Of OctreeObject, Boolean)

        Dim faceIndex As Integer = 0

        ' stride is the number of doubles per vertex: x, y, z plus nx, ny, nz with normals. Three
        ' vertices with normals take 18 doubles, starting at 0, 6 and 12.
        Dim stride As Integer = 0
        If hasNormals Then
            stride = 6
        Else
            stride = 3
        End If

        For Each actorWithFaces In actorsWithFaces

            Dim faces As List(Of Face) = actorWithFaces.Value
            faceIndex = 0

            While faceIndex < faces.Count

                Dim faceID As Integer = faceIndex
                Dim face As Face = faces(faceIndex)
                ' The face is converted to its flat coordinate array, laid out with the stride
                ' above.
                Dim faceTriangle As Double() = face
                Dim vertexIndex As Integer = 0

                ' i steps through the array by stride while vertexIndex counts vertices. With
                ' normals, i = 12 is vertexIndex 2.
                For i As Integer = 0 To faceTriangle.Length - 1 Step stride

                    Dim triangleVertex As OctreeObject = Nothing
                    If hasNormals Then

                        triangleVertex = _
                            New OctreeObject(New Vertex3DWithNormal(
                                             faceTriangle(i), faceTriangle(i + 1), faceTriangle(i + 2), _
                                             faceTriangle(i + 3), faceTriangle(i + 4), faceTriangle(i + 5)), _
                                             actorWithFaces.Key, faceID, vertexIndex)

                    Else

                        ' Without normals, the normal is zeroed so both cases store the same
                        ' vertex type.
                        triangleVertex = _
                            New OctreeObject(New Vertex3DWithNormal(
                                             faceTriangle(i), faceTriangle(i + 1), _
                                             faceTriangle(i + 2), 0.0, 0.0, 0.0), _
                                             actorWithFaces.Key, faceID, vertexIndex)
                    End If

                    vertexOctree.Add(triangleVertex)
                    vertices.Add(triangleVertex, False)

                    vertexIndex += 1

                Next

                faceIndex += 1

            End While

        Next

        Dim mergedVertices As New Dictionary(Of OctreeObject, Boolean)

        For Each vertex In vertices.Keys

            ' A vertex already moved as a neighbour never becomes an anchor.
            If mergedVertices.ContainsKey(vertex) Then Continue For

            ' Marked before the search, so the check below skips the anchor if the query returns
            ' it.
            mergedVertices.Add(vertex, False)

            Dim foundv As List(Of OctreeObject) = _
                vertexOctree.GetNodes(vertex.Vertex.X, vertex.Vertex.Y, vertex.Vertex.Z, tolerance)

            Dim averagePosition As Vector3 = Nothing
            Dim averageNormal As Vector3 = Nothing
            ' Called once per anchor with the anchor's own vertex, before any neighbour is
            ' examined.
            KeepAndRetrieveAveragePositionAndNormals(vertex.Vertex, averagePosition, averageNormal)
            If Not (foundv Is Nothing) AndAlso foundv.Count > 0 Then
                For Each vertex2 In foundv

                    If mergedVertices.ContainsKey(vertex2) Then
                        Continue For
                    End If

                    ' Vertices on the same face of the same actor are never snapped to each other.
                    ' They also stay unmarked, so they can anchor later.
                    If vertex.HostID = vertex2.HostID AndAlso vertex.FaceID = vertex2.FaceID Then
                        Continue For
                    End If

                    ' Finds the neighbour's face by actor key and face index and converts it the
                    ' same way as above.
                    Dim faceTri2 As Double() = actorsWithFaces(vertex2.HostID)(vertex2.FaceID)

                    ' Both branches write the position; only this branch, and only with
                    ' hasNormals, also writes the normal.
                    If mergeVertices Then

                        ' VertexID is the vertex's index within its face, so stride * VertexID
                        ' is the offset of its X. For example, with normals, vertex 2 starts at
                        ' element 12.
                        faceTri2(stride * vertex2.VertexID) = averagePosition.X

                        faceTri2(stride * vertex2.VertexID + 1) = averagePosition.Y

                        faceTri2(stride * vertex2.VertexID + 2) = averagePosition.Z

                        If hasNormals Then
                            faceTri2(stride * vertex2.VertexID + 3) = averageNormal.X

                            faceTri2(stride * vertex2.VertexID + 4) = averageNormal.Y

                            faceTri2(stride * vertex2.VertexID + 5) = averageNormal.Z
                        End If

                    Else

                        ' Without mergeVertices, normals are left as they are, even when the faces
                        ' carry them.
                        faceTri2(stride * vertex2.VertexID) = averagePosition.X

                        faceTri2(stride * vertex2.VertexID + 1) = averagePosition.Y

                        faceTri2(stride * vertex2.VertexID + 2) = averagePosition.Z

                    End If

                    ' Once marked, a neighbour is neither moved by a later anchor nor used as an
                    ' anchor itself.
                    mergedVertices.Add(vertex2, False)

                Next

            End If

        Next

    End Sub

End Class
End Namespace
