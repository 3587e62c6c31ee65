' Rebuilds triangle geometry from the writer's streams: an index stream whose values point at
' fixed 24-byte records in a vertex stream and, when normals are wanted, a parallel normal index
' stream pointing into a normal stream. The two read overrides return triangle collections, while
' the Extract methods fill caller-supplied arrays, either through the private fill methods here or
' through helpers inherited or defined elsewhere in the class. All of them share the four streams
' and the two encodings. Each reader rewinds the streams to zero before reading, so these methods
' can be called repeatedly and in any order.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport
Partial Friend NotInheritable Class StreamMeshWriter : Inherits BoundingBoxGeometry.BoundingBoxBuilderBase
    ''' <summary>
    ''' Walks the index stream once, three indices per triangle. Each index selects a position
    ''' record in the vertex stream, so vertices shared by several triangles are read once per use.
    ''' </summary>
    Friend Overrides Function ReadTriangles() As Triangle3DCollection
        ' The triangle count is passed as the initial size, because the loop adds exactly that
        ' many triangles.
        Dim Data As New Triangle3DCollection(GetTriangleCount)
        ' The index stream is consumed sequentially, so it must start at zero; without this a
        ' second call would continue from where the previous read stopped.
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        For i As Integer = 1 To GetTriangleCount()
            ' Records are 24 bytes apart, so index 5 starts at byte 120; the seek is absolute,
            ' which makes the vertex stream's current position irrelevant.
            Dim Offset As Integer = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            ' Visual Basic evaluates arguments left to right, so the three consecutive reads land
            ' in X, Y and Z in record order.
            Dim v1 As Vertex3D = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
            Offset = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            Dim v2 As Vertex3D = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
            Offset = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            Dim v3 As Vertex3D = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
            Dim Triangle As New Triangle3D(v1, v2, v3)
            AddTriangle(Data, Triangle)
        Next
        Return Data
    End Function

    ''' <summary>
    ''' Same walk as ReadTriangles, but each corner also has its own entry in the normal index
    ''' stream. A corner's position and normal are therefore looked up independently and may use
    ''' different record numbers.
    ''' </summary>
    Friend Overrides Function ReadTrianglesWithNormals() As Triangle3DWithNormalsCollection
        Dim Data As New Triangle3DWithNormalsCollection(GetTriangleCount)
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        For i As Integer = 1 To GetTriangleCount()
            Dim Offset As Integer = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            ' The normal index is decoded with the normal encoding, not the position one, because
            ' the two index streams may store values at different widths.
            Dim NormalOffset As Integer = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, NormalOffset, IO.SeekOrigin.Begin)
            ' The first three reads come from the vertex stream and the last three from the normal
            ' stream, in argument order.
            Dim v1 As Vertex3DWithNormal = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Offset = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            NormalOffset = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, NormalOffset, IO.SeekOrigin.Begin)
            Dim v2 As Vertex3DWithNormal = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Offset = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            NormalOffset = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, NormalOffset, IO.SeekOrigin.Begin)
            Dim v3 As Vertex3DWithNormal = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Dim Triangle As New Triangle3DWithNormals(v1, v2, v3)
            AddTriangleWithNormals(Data, Triangle)
        Next
        Return Data
    End Function

    Friend Sub ExtractTriangles(ByRef vertexCount As Integer, coordinates As Double(), indices As Integer())
        ReadIndexedVertices(vertexCount, coordinates, indices)
    End Sub

    Friend Sub ExtractIndexedTriangles(ByRef vertexCount As Integer, coordinates As Double(), indices As Integer())
        FillInterleavedIndexedVertices(vertexCount, coordinates, indices)
    End Sub

    Friend Sub ExtractVerticesWithNormals(ByRef vertexCount As Integer, positions As Double(), normals As Double(), indices As Integer())
        FillIndexedVerticesWithNormals(vertexCount, positions, normals, indices)
    End Sub

    ''' <summary>
    ''' The triangle count is set before delegating and does not depend on anything the fill step
    ''' does.
    ''' </summary>
    Friend Sub ExtractVerticesWithCount(ByRef vertexCount As Integer, ByRef triangleCount As Integer, positions As Double(), normals As Double(), indices As Integer())
        triangleCount = GetTriangleCount()
        ExtractVerticesWithNormals(vertexCount, positions, normals, indices)
    End Sub

    ''' <summary>
    ''' The auxiliary count is taken from GetSkippedCount only after BuildUniqueVertices has
    ''' returned.
    ''' </summary>
    Friend Sub ExtractTriangleSet(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer())
        BuildUniqueVertices(vertexCount, coordinates, indices)
        auxiliaryCount = GetSkippedCount()
    End Sub

    Friend Sub ExtractTriangleSetWithNormals(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer())
        BuildUniqueVerticesWithNormals(vertexCount, coordinates, indices)
        auxiliaryCount = GetSkippedCount()
    End Sub

    ''' <summary>
    ''' Calls ReadMeshFaces first, then reports GetSkippedCount and the triangle count through the
    ''' ByRef arguments.
    ''' </summary>
    Friend Sub ExtractTriangleBlock(ByRef vertexCount As Integer, ByRef triangleCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        ReadMeshFaces(vertexCount, coordinates, indices, extraIndices)
        auxiliaryCount = GetSkippedCount()
        triangleCount = GetTriangleCount()
    End Sub

    ''' <summary>
    ''' Same shape as ExtractTriangleBlock, but the arrays are filled by lkDYLQTPCv.
    ''' </summary>
    Friend Sub ExtractVertexBlock(ByRef vertexCount As Integer, ByRef triangleCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        lkDYLQTPCv(vertexCount, coordinates, indices, extraIndices)
        auxiliaryCount = GetSkippedCount()
        triangleCount = GetTriangleCount()
    End Sub

    ''' <summary>
    ''' Runs ExtractVertexBlock and discards the triangle count it reports through a local.
    ''' </summary>
    Friend Sub ExtractVertexBlockWithCounts(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        Dim IgnoredTriangleCount As Integer = 0
        ExtractVertexBlock(vertexCount, IgnoredTriangleCount, auxiliaryCount, coordinates, indices, extraIndices)
    End Sub

    Friend Sub ExtractTriangleBlockWithCounts(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, coordinates As Double(), indices As Integer(), extraIndices As Integer())
        Dim IgnoredTriangleCount As Integer = 0
        ExtractTriangleBlock(vertexCount, IgnoredTriangleCount, auxiliaryCount, coordinates, indices, extraIndices)
    End Sub

    ''' <summary>
    ''' Calls ReadMeshWithNormals and then reports GetSkippedCount; no triangle count is returned.
    ''' </summary>
    Friend Sub ExtractVertexDataWithCounts(ByRef vertexCount As Integer, ByRef auxiliaryCount As Integer, positions As Double(), normals As Double(), indices As Integer(), extraIndices As Integer())
        ReadMeshWithNormals(vertexCount, positions, normals, indices, extraIndices)
        auxiliaryCount = GetSkippedCount()
    End Sub

    ''' <summary>
    ''' Needs indices sized for triangle count times 3 corners. Positions and normals need 3 slots
    ''' per distinct vertex, which is at most triangle count times 9 when no corner repeats.
    ''' </summary>
    Private Sub FillIndexedVerticesWithNormals(ByRef vertexCount As Integer, positions As Double(), normals As Double(), indices As Integer())
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        ' Maps each distinct position-and-normal pair to its output slot. A pair seen again, as
        ' judged by the equality of Vertex3DWithNormal, reuses the earlier slot instead of being
        ' written twice.
        Dim VertexIndex As New Dictionary(Of Vertex3DWithNormal, Integer)
        Dim NextIndex As Integer = 0
        ' There is one iteration per corner, so 2 triangles give i from 0 to 5, and indices(i)
        ' lines up with the corner order in the index streams.
        For i As Integer = 0 To GetTriangleCount() * 3 - 1
            Dim Offset As Integer = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            Dim NormalOffset As Integer = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, NormalOffset, IO.SeekOrigin.Begin)
            Dim Vertex As Vertex3DWithNormal = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Dim ExistingIndex As Integer = 0
            ' A repeated corner only writes its existing slot into indices and leaves positions
            ' and normals untouched.
            If VertexIndex.TryGetValue(Vertex, ExistingIndex) Then
                indices(i) = ExistingIndex
            Else
                ' Slots are packed in order of first appearance; the third new vertex (NextIndex
                ' 2) goes to positions and normals 6 to 8.
                Dim BaseIndex As Integer = NextIndex * 3
                positions(BaseIndex) = Vertex.X
                positions(BaseIndex + 1) = Vertex.Y
                positions(BaseIndex + 2) = Vertex.Z
                normals(BaseIndex) = Vertex.Xn
                normals(BaseIndex + 1) = Vertex.Yn
                normals(BaseIndex + 2) = Vertex.Zn
                indices(i) = NextIndex
                VertexIndex.Add(Vertex, NextIndex)
                NextIndex += 1
            End If
        Next
        ' vertexCount is derived from the finished map by CountVertexWithNormalMap rather than
        ' taken from NextIndex.
        vertexCount = CountVertexWithNormalMap(VertexIndex)
    End Sub

    ''' <summary>
    ''' Same deduplication as FillIndexedVerticesWithNormals, but position and normal share one
    ''' array with 6 values per distinct vertex. Coordinates therefore needs up to triangle count
    ''' times 18 slots.
    ''' </summary>
    Private Sub FillInterleavedIndexedVertices(ByRef vertexCount As Integer, coordinates As Double(), indices As Integer())
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        Dim VertexIndex As New Dictionary(Of Vertex3DWithNormal, Integer)
        Dim NextIndex As Integer = 0
        For i As Integer = 0 To GetTriangleCount() * 3 - 1
            Dim Offset As Integer = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, Offset, IO.SeekOrigin.Begin)
            Dim NormalOffset As Integer = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, NormalOffset, IO.SeekOrigin.Begin)
            Dim Vertex As Vertex3DWithNormal = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Dim ExistingIndex As Integer = 0
            If VertexIndex.TryGetValue(Vertex, ExistingIndex) Then
                indices(i) = ExistingIndex
            Else
                ' The third new vertex (NextIndex 2) occupies coordinates 12 to 17: position in 12
                ' to 14 and normal in 15 to 17.
                Dim BaseIndex As Integer = NextIndex * 6
                coordinates(BaseIndex) = Vertex.X
                coordinates(BaseIndex + 1) = Vertex.Y
                coordinates(BaseIndex + 2) = Vertex.Z
                coordinates(BaseIndex + 3) = Vertex.Xn
                coordinates(BaseIndex + 4) = Vertex.Yn
                coordinates(BaseIndex + 5) = Vertex.Zn
                indices(i) = NextIndex
                VertexIndex.Add(Vertex, NextIndex)
                NextIndex += 1
            End If
        Next
        ' As in the non-interleaved version, the count comes from the map, and it is the caller's
        ' bound on valid entries in coordinates.
        vertexCount = CountVertexWithNormalMap(VertexIndex)
    End Sub
End Class
End Namespace
