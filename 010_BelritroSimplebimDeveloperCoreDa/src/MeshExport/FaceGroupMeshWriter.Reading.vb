' Reads triangle mesh data back out of four streams: an index stream and a normal-index stream,
' whose entries are record numbers into a vertex stream and a normal stream of 24-byte records.
' ReadTrianglesWithNormals turns each group of three corners into a triangle object. The private
' Build methods instead flatten the corners into caller-supplied arrays, merging repeated vertices
' through a dictionary so that each corner gets an index into a shared vertex list. The readers
' shown here rewind all four shared streams before starting, so two reads on one instance must not
' run interleaved. The Friend wrappers hand off to these builders and fill their count outputs
' from GetTriangleCount and GetFaceIndiciesCount.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.MeshExport
Partial Friend NotInheritable Class FaceGroupMeshWriter
    Inherits BoundingBoxGeometry.AbstractVerticiesAndFacesGroup

    ''' <summary>
    ''' Rebuilds every triangle with a separate position and normal at each of its three corners,
    ''' keeping the order of the index streams, with no merging of repeated vertices.
    ''' </summary>
    Friend Overrides Function ReadTrianglesWithNormals() As ReferenceGeometry.Triangle3DWithNormalsCollection

        ' The collection's starting size comes from the triangle count, so it does not have to
        ' grow while it is filled.
        Dim ReferenceTriangles As New ReferenceGeometry.Triangle3DWithNormalsCollection(GetTriangleCount(Me))

        'Reset Position
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        Dim STempV1 As ReferenceGeometry.Vertex3DWithNormal
        Dim STempV2 As ReferenceGeometry.Vertex3DWithNormal
        Dim STempV3 As ReferenceGeometry.Vertex3DWithNormal

        Dim STempTri As ReferenceGeometry.Triangle3DWithNormals

        Dim n As Integer

        Dim Geometrystartindex As Integer
        Dim Normalstartindex As Integer

        ' VB evaluates the For upper bound once, so the count is read a single time; a count of
        ' zero skips the loop and returns an empty collection.
        For n = 1 To GetTriangleCount(Me)
            ' Record numbers become byte offsets at 24 bytes per record, three doubles of 8 bytes
            ' each; for example, record 5 seeks to byte 120.
            Geometrystartindex = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Geometrystartindex, IO.SeekOrigin.Begin)
            ' The normal index is read from its own stream, so a corner's position and its normal
            ' may use different record numbers.
            Normalstartindex = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, Normalstartindex, IO.SeekOrigin.Begin)
            ' VB evaluates arguments left to right, so the three reads from each stream fill X, Y,
            ' Z and then Xn, Yn, Zn in the order they are stored.
            STempV1 = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

            Geometrystartindex = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Geometrystartindex, IO.SeekOrigin.Begin)
            Normalstartindex = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, Normalstartindex, IO.SeekOrigin.Begin)
            STempV2 = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), vJajHsjvJNXkIdWlYbyl(normalStream), vJajHsjvJNXkIdWlYbyl(normalStream), vJajHsjvJNXkIdWlYbyl(normalStream))

            Geometrystartindex = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Geometrystartindex, IO.SeekOrigin.Begin)
            Normalstartindex = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, Normalstartindex, IO.SeekOrigin.Begin)
            STempV3 = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), vJajHsjvJNXkIdWlYbyl(normalStream), vJajHsjvJNXkIdWlYbyl(normalStream), vJajHsjvJNXkIdWlYbyl(normalStream))

            ' Corner order is kept as read, so the winding stays the same as in the index stream.
            STempTri = New ReferenceGeometry.Triangle3DWithNormals(STempV1, STempV2, STempV3)

            AddTriangleWithNormals(ReferenceTriangles, STempTri)

        Next

        Return ReferenceTriangles

    End Function

    ''' <summary>
    ''' These three Friend methods only forward to the private builders; the caller allocates the
    ''' arrays, and the builders fill them in place.
    ''' </summary>
    Friend Sub ReadIndexedVertices(ByRef uniqueVertexCount As Integer, vertices As Double(), indices As Integer())

        BuildIndexedVertices(uniqueVertexCount, vertices, indices)

    End Sub

    Friend Sub ReadIndexedVerticesWithNormals(ByRef uniqueVertexCount As Integer, vertices As Double(), indices As Integer())

        BuildIndexedVerticesWithNormals(uniqueVertexCount, vertices, indices)

    End Sub

    Friend Sub ReadIndexedVerticesAndNormals(ByRef uniqueVertexCount As Integer, vertices As Double(), normals As Double(), indices As Integer())

        BuildIndexedVerticesAndNormals(uniqueVertexCount, vertices, normals, indices)

    End Sub

    ''' <summary>
    ''' triangleCount is set from GetTriangleCount(Me) before the read, so it holds even if the read throws.
    ''' </summary>
    Friend Sub GetIndexedVerticesAndNormals(ByRef uniqueVertexCount As Integer, ByRef triangleCount As Integer, vertices As Double(), normals As Double(), indices As Integer())

        triangleCount = GetTriangleCount(Me)
        ReadIndexedVerticesAndNormals(uniqueVertexCount, vertices, normals, indices)

    End Sub

    Friend Sub GetVertexData(ByRef uniqueVertexCount As Integer, ByRef vertexCount As Integer, vertices As Double(), indices As Integer())
        bjb(uniqueVertexCount, vertices, indices)
        ' vertexCount is set only after the read returns, so if the read throws, the caller's
        ' value stays unchanged.
        vertexCount = GetFaceIndiciesCount(Me)

    End Sub

    Friend Sub GetVertexDataAlternative(ByRef uniqueVertexCount As Integer, ByRef vertexCount As Integer, vertices As Double(), indices As Integer())
        I0SilwpX1(uniqueVertexCount, vertices, indices)
        vertexCount = GetFaceIndiciesCount(Me)

    End Sub

    Friend Sub GetFaceData(ByRef uniqueVertexCount As Integer, ByRef triangleCount As Integer, ByRef vertexCount As Integer, vertices As Double(), indices As Integer(), faceIndices As Integer())

        kgZ7V5S8e(uniqueVertexCount, vertices, indices, faceIndices)
        vertexCount = GetFaceIndiciesCount(Me)
        triangleCount = GetTriangleCount(Me)

    End Sub

    Friend Sub GetFaceDataAlternative(ByRef uniqueVertexCount As Integer, ByRef triangleCount As Integer, ByRef vertexCount As Integer, vertices As Double(), indices As Integer(), faceIndices As Integer())

        BeaNa2eEn(uniqueVertexCount, vertices, indices, faceIndices)
        vertexCount = GetFaceIndiciesCount(Me)
        triangleCount = GetTriangleCount(Me)

    End Sub

    Friend Sub LoadFaceDataAlternative(ByRef uniqueVertexCount As Integer, ByRef vertexCount As Integer, vertices As Double(), indices As Integer(), faceIndices As Integer())

        ' The triangle count is taken into a local and then dropped; only the unique and
        ' face-index counts reach the caller.
        Dim triangleCount As Integer = 0
        GetFaceDataAlternative(uniqueVertexCount, triangleCount, vertexCount, vertices, indices, faceIndices)

    End Sub

    Friend Sub LoadFaceData(ByRef uniqueVertexCount As Integer, ByRef vertexCount As Integer, vertices As Double(), indices As Integer(), faceIndices As Integer())

        Dim triangleCount As Integer = 0
        GetFaceData(uniqueVertexCount, triangleCount, vertexCount, vertices, indices, faceIndices)

    End Sub

    ''' <summary>
    ''' The caller must size indices for triangleCount*3 entries and both vertices and normals for
    ''' three doubles per unique vertex; the worst case is triangleCount*9 each, when no corners are
    ''' shared, and an array that is too short throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub BuildIndexedVerticesAndNormals(ByRef uniqueVertexCount As Integer,
                          vertices As Double(), normals As Double(), indices As Integer())
        Dim Eid As Integer
        Dim Geometrystartindex As Integer
        Dim Normalstartindex As Integer
        Dim Vertexstartindex As Integer
        Dim UniqueIndex As Integer

        Dim STempV As ReferenceGeometry.Vertex3DWithNormal

        'Reset Position
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        Dim VertexLookup As New Dictionary(Of ReferenceGeometry.Vertex3DWithNormal, Integer)

        ' Eid walks over every corner of every triangle and is also the slot in indices that
        ' receives that corner's index.
        For Eid = 0 To GetTriangleCount(Me) * 3 - 1

            Geometrystartindex = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Geometrystartindex, IO.SeekOrigin.Begin)
            Normalstartindex = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, Normalstartindex, IO.SeekOrigin.Begin)

            '*coordinates, normals
            STempV = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream),
                                                ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

            'build lookup dictionary
            Dim LGIND As Integer = 0
            ' A corner whose position and normal equal an earlier one, by the equality of
            ' Vertex3DWithNormal, reuses that earlier index and writes no new data. For example,
            ' two triangles sharing an edge give six corners but four unique vertices.
            If VertexLookup.TryGetValue(STempV, LGIND) Then
                indices(Eid) = LGIND
            Else
                ' Unique vertices are packed in the order they are first seen, three doubles
                ' apiece, so unique vertex 2 starts at element 6 of both vertices and normals.
                Vertexstartindex = UniqueIndex * 3

                vertices(Vertexstartindex) = STempV.X
                vertices(Vertexstartindex + 1) = STempV.Y
                vertices(Vertexstartindex + 2) = STempV.Z
                normals(Vertexstartindex) = STempV.Xn
                normals(Vertexstartindex + 1) = STempV.Yn
                normals(Vertexstartindex + 2) = STempV.Zn

                indices(Eid) = UniqueIndex
                ' The entry is added only after its data has been written, so every index in the
                ' lookup points at a filled slot.
                VertexLookup.Add(STempV, UniqueIndex)
                UniqueIndex += 1
            End If

        Next

        ' The count is read from the lookup after all corners are processed, so it covers every
        ' unique vertex that was added.
        uniqueVertexCount = CountVertexWithNormalMap(VertexLookup)

    End Sub

    ''' <summary>
    ''' This builder puts position and normal into one interleaved array, so vertices needs six
    ''' doubles per unique vertex, up to triangleCount*18.
    ''' </summary>
    Private Sub BuildIndexedVerticesWithNormals(ByRef uniqueVertexCount As Integer, vertices As Double(), indices As Integer())

        Dim Eid As Integer
        Dim Geometrystartindex As Integer
        Dim Normalstartindex As Integer
        Dim Vertexstartindex As Integer
        Dim UniqueIndex As Integer

        Dim STempV As ReferenceGeometry.Vertex3DWithNormal

        'Reset Position
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        Dim VertexLookup As New Dictionary(Of ReferenceGeometry.Vertex3DWithNormal, Integer)

        For Eid = 0 To GetTriangleCount(Me) * 3 - 1

            Geometrystartindex = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Geometrystartindex, IO.SeekOrigin.Begin)
            Normalstartindex = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, Normalstartindex, IO.SeekOrigin.Begin)

            '*coordinates, normals
            STempV = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream),
                                                ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

            'build lookup dictionary
            Dim LGIND As Integer = 0
            If VertexLookup.TryGetValue(STempV, LGIND) Then
                indices(Eid) = LGIND
            Else
                ' With a stride of 6, unique vertex 2 starts at element 12, laid out as X, Y, Z,
                ' Xn, Yn, Zn.
                Vertexstartindex = UniqueIndex * 6
                vertices(Vertexstartindex) = STempV.X
                vertices(Vertexstartindex + 1) = STempV.Y
                vertices(Vertexstartindex + 2) = STempV.Z
                vertices(Vertexstartindex + 3) = STempV.Xn
                vertices(Vertexstartindex + 4) = STempV.Yn
                vertices(Vertexstartindex + 5) = STempV.Zn

                indices(Eid) = UniqueIndex
                VertexLookup.Add(STempV, UniqueIndex)
                UniqueIndex += 1
            End If

        Next

        uniqueVertexCount = CountVertexWithNormalMap(VertexLookup)

    End Sub

    ''' <summary>
    ''' This builder writes positions only, at three doubles per unique vertex.
    ''' </summary>
    Private Sub BuildIndexedVertices(ByRef uniqueVertexCount As Integer, vertices As Double(), indices As Integer())

        Dim Eid As Integer
        Dim Geometrystartindex As Integer
        Dim Normalstartindex As Integer
        Dim Vertexstartindex As Integer
        Dim UniqueIndex As Integer

        Dim STempV As ReferenceGeometry.Vertex3D

        'Reset Position
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        Dim VertexLookup As New Dictionary(Of ReferenceGeometry.Vertex3D, Integer)

        For Eid = 0 To GetTriangleCount(Me) * 3 - 1

            Geometrystartindex = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Geometrystartindex, IO.SeekOrigin.Begin)
            ' The normal index is still read and the normal stream is still sought for each
            ' corner, although only positions go into the output.
            Normalstartindex = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, Normalstartindex, IO.SeekOrigin.Begin)

            STempV = New ReferenceGeometry.Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))

            'build lookup dictionary
            Dim LGIND As Integer = 0
            ' The key here is the position alone, so corners at the same point with different
            ' normals merge into one index, while the builders with normals keep them apart.
            If VertexLookup.TryGetValue(STempV, LGIND) Then
                indices(Eid) = LGIND
            Else
                Vertexstartindex = UniqueIndex * 3
                vertices(Vertexstartindex) = STempV.X
                vertices(Vertexstartindex + 1) = STempV.Y
                vertices(Vertexstartindex + 2) = STempV.Z

                indices(Eid) = UniqueIndex
                VertexLookup.Add(STempV, UniqueIndex)
                UniqueIndex += 1
            End If

        Next

        ' The unique count is taken from the positions-only lookup, so it can be smaller than in
        ' the builders with normals for the same mesh.
        uniqueVertexCount = CountVertexIndexMap(VertexLookup)
    End Sub

End Class
End Namespace
