Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Merge near neigbours
    ''' </summary>
    Public Shared Sub MergeNearNeigbours(hasNormals As Boolean, mergeVertices As Boolean, tolerance As Double, ByRef actorsWithFaces As Dictionary(Of Integer, List(Of ReferenceGeometry.Face)))
        ' Overall bounds start from the first face found. If actorsWithFaces is empty, every limit
        ' stays 0 and the octree gets a zero-size box.
        Dim boundingBox As ReferenceGeometry.AxisAlignedBoundingBox
        Dim octreeObjectsDictionary As Dictionary(Of OctreeObject, Boolean)
        Dim mergedPointsDictionary As Dictionary(Of OctreeObject, Boolean)
        Dim isFirst As Boolean
        Dim counter As Integer
        Dim stride As Integer

        Dim xMax As Double
        Dim yMax As Double
        Dim zMax As Double
        Dim xMin As Double
        Dim yMin As Double
        Dim zMin As Double

        Dim octree As Octree
        Dim face As ReferenceGeometry.Face
        Dim faces As List(Of ReferenceGeometry.Face)
        Dim polyFace As ReferenceGeometry.Face
        Dim vec As ReferenceGeometry.Vertex3DWithNormal
        Dim faceId As Integer
        Dim index As Integer
        Dim subId As Integer

        isFirst = True

        'Step 1: Create Octree
        For Each kvp In actorsWithFaces
            For Each face In kvp.Value
                If isFirst Then
                    isFirst = False
                    boundingBox = face.BoundingBox
                    xMax = boundingBox.XMax
                    yMax = boundingBox.YMax
                    zMax = boundingBox.ZMax
                    xMin = boundingBox.XMin
                    yMin = boundingBox.YMin
                    zMin = boundingBox.ZMin
                Else
                    boundingBox = face.BoundingBox
                    If xMax < boundingBox.XMax Then xMax = boundingBox.XMax

                    If yMax < boundingBox.YMax Then yMax = boundingBox.YMax

                    If zMax < boundingBox.ZMax Then zMax = boundingBox.ZMax

                    If xMin > boundingBox.XMin Then xMin = boundingBox.XMin

                    If yMin > boundingBox.YMin Then yMin = boundingBox.YMin

                    If zMin > boundingBox.ZMin Then zMin = boundingBox.ZMin
                End If
            Next
        Next

        octree = New Octree(New ReferenceGeometry.AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, yMax, zMax), 50, tolerance)
        octreeObjectsDictionary = New Dictionary(Of OctreeObject, Boolean)

        ' Each vertex is packed as X, Y, Z, followed by NX, NY, NZ when hasNormals is set. The
        ' face's Vertices array must therefore be a whole multiple of stride, or the reads below
        ' run past its end.
        If hasNormals Then
            stride = 6
        Else
            stride = 3
        End If

        For Each kvp In actorsWithFaces
            faces = kvp.Value
            counter = 0
            While counter < faces.Count
                faceId = counter
                face = faces(counter)
                index = 0
                ' SubId is the vertex's ordinal within its face. Writes later use stride * SubId,
                ' so SubId 2 with stride 6 targets elements 12 to 17.
                subId = 0
                While index < DirectCast(face.Vertices, Double()).Length
                    Dim octreeObject As OctreeObject = Nothing

                    If hasNormals Then
                        ' The octree keeps these values as they are now. Later writes to the face
                        ' arrays do not move its nodes, so every lookup uses the original
                        ' positions.
                        vec = New ReferenceGeometry.Vertex3DWithNormal(DirectCast(face.Vertices, Double())(index), DirectCast(face.Vertices, Double())(index + 1), DirectCast(face.Vertices, Double())(index + 2), DirectCast(face.Vertices, Double())(index + 3), DirectCast(face.Vertices, Double())(index + 4), DirectCast(face.Vertices, Double())(index + 5))
                        octreeObject = New OctreeObject(vec, kvp.Key, faceId, subId)
                    Else
                        vec = New ReferenceGeometry.Vertex3DWithNormal(DirectCast(face.Vertices, Double())(index), DirectCast(face.Vertices, Double())(index + 1), DirectCast(face.Vertices, Double())(index + 2), 0.0, 0.0, 0.0)
                        octreeObject = New OctreeObject(vec, kvp.Key, faceId, subId)
                    End If

                    octree.AddNode(octreeObject)
                    ' A key can be added only once, and Add throws on a repeat.
                    octreeObjectsDictionary.Add(octreeObject, False)

                    index += stride
                    subId += 1
                End While
                counter += 1
            End While
        Next

        mergedPointsDictionary = New Dictionary(Of OctreeObject, Boolean)

        'Step 2: Lookup for Merge
        For Each octreeObject In octreeObjectsDictionary.Keys
            ' Points already merged as neighbours are not used as seeds, so each vertex is written
            ' at most once.
            If mergedPointsDictionary.ContainsKey(octreeObject) Then
                Continue For
            Else
                mergedPointsDictionary.Add(octreeObject, False)
            End If

            Dim neigbours As List(Of OctreeObject) = octree.GetNodes(octreeObject.Vertex.X, octreeObject.Vertex.Y, octreeObject.Vertex.Z, tolerance)
            Dim avgPoint As Vector3 = Nothing
            Dim avgNormal As Vector3 = Nothing

            ' Every neighbour of this seed gets values derived from the seed's vertex alone. The
            ' seed itself is never written.
            GetMedianNormalAndPosition(octreeObject.Vertex, avgPoint, avgNormal)

            If neigbours IsNot Nothing AndAlso neigbours.Count > 0 Then
                For Each neigbour In neigbours

                    If mergedPointsDictionary.ContainsKey(neigbour) Then
                        'Next processing point
                        Continue For
                    End If

                    ' Vertices of the same face are not merged with each other. They are also not
                    ' marked as merged, so they can still act as seeds later.
                    If octreeObject.ActorId = neigbour.ActorId AndAlso octreeObject.FaceId = neigbour.FaceId Then
                        Continue For
                    End If

                    'FindFace
                    faces = actorsWithFaces.Item(neigbour.ActorId)
                    polyFace = faces.Item(neigbour.FaceId)

                    'Step 3:Merge points and assign face
                    If mergeVertices Then
                        ' Both branches write the position. mergeVertices only decides whether the
                        ' normal is overwritten too.
                        DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId) = avgPoint.X
                        DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 1) = avgPoint.Y
                        DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 2) = avgPoint.Z

                        If hasNormals Then
                            DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 3) = avgNormal.X
                            DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 4) = avgNormal.Y
                            DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 5) = avgNormal.Z
                        End If
                    Else
                        DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId) = avgPoint.X
                        DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 1) = avgPoint.Y
                        DirectCast(polyFace.Vertices, Double())(stride * neigbour.SubId + 2) = avgPoint.Z
                    End If

                    ' Marking the neighbour stops it from being rewritten by a later seed or used
                    ' as a seed itself.
                    mergedPointsDictionary.Add(neigbour, False)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Decimate point within polygon radial distance.
    ''' </summary>
    ''' <param name="polygon">polygon collection of coordinates</param>
    ''' <param name="tolerance">tolerance radius for decimate</param>
    Public Shared Function MergeNearPointWithinPolygonRadialDistance(ByVal polygon As Double(), hasNormals As Boolean, tolerance As Double) As Double()
        Dim source As List(Of Vector3)

        Dim x As Integer, y, stride, subcounter, increment As Integer
        Dim point, sourcePoint, normal As Vector3
        Dim newPoint, firstPoint, firstNormal, sourceNormal As Vector3
        Dim tolerance2 As Double
        Dim pointsArray As Double()

        'Set point tolerance * tolerance
        tolerance2 = tolerance * tolerance

        stride = 0
        increment = 0
        source = New List(Of Vector3)()

        If hasNormals Then
            stride = 6
            increment = 2
        Else
            stride = 3
            increment = 1
        End If

        'If array has 3 or less points there is no need to decimate it.
        If polygon.Length / stride <= 3 Then
            Return polygon
        End If

        'Input point
        point = New Vector3(polygon(0), polygon(1), polygon(2))
        firstPoint = New Vector3(polygon(0), polygon(1), polygon(2))
        ' When hasNormals is set, the list interleaves each point with its normal, which is why
        ' increment is 2.
        source.Add(point)

        If hasNormals Then
            firstNormal = New Vector3(polygon(3), polygon(4), polygon(5))
            source.Add(firstNormal)
        End If

        x = stride
        newPoint = Nothing

        While x < polygon.Length

            newPoint = New Vector3(polygon(x), polygon(x + 1), polygon(x + 2))

            ' Each point is compared with the last kept point, not the previous input point. A run
            ' of close points collapses onto the first point of that run.
            If Vector3.DistanceSquared(point, newPoint) < tolerance2 Then
                x += stride
            Else
                source.Add(newPoint)

                If hasNormals Then
                    normal = New Vector3(polygon(x + 3), polygon(x + 4), polygon(x + 5))
                    source.Add(normal)
                End If

                point = newPoint
                x += stride
            End If
        End While

        ' If the last kept point is within tolerance of the first, the first point and its normal
        ' are dropped. When nothing was kept after the first point, this leaves an empty list and
        ' an empty result.
        If Vector3.DistanceSquared(point, firstPoint) < tolerance2 Then
            If hasNormals Then
                source.RemoveAt(1)
            End If
            source.RemoveAt(0)
        End If

        ' Every Vector3 adds three doubles, normals included. For example, 4 kept points with
        ' normals give 8 vectors, which is 24 elements.
        pointsArray = New Double(source.Count * 3 - 1) {}

        subcounter = 0
        y = 0

        While y < source.Count
            sourcePoint = source(y)

            pointsArray(subcounter) = sourcePoint.X
            subcounter += 1
            pointsArray(subcounter) = sourcePoint.Y
            subcounter += 1
            pointsArray(subcounter) = sourcePoint.Z
            subcounter += 1

            If hasNormals Then
                sourceNormal = source(y + 1)

                pointsArray(subcounter) = sourceNormal.X
                subcounter += 1
                pointsArray(subcounter) = sourceNormal.Y
                subcounter += 1
                pointsArray(subcounter) = sourceNormal.Z
                subcounter += 1
            End If
            y += increment
        End While

        Return pointsArray
    End Function

End Class
End Namespace
