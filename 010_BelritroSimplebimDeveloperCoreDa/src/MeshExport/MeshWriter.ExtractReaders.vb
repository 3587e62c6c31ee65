' Reads a triangle mesh back out of four streams: vertex indices, normal indices, and the vertex
' and normal records those indices point at. Each index is read in sequence, multiplied by 24 to
' get a byte offset, and the matching record is sought and its three coordinates read.
' ReadTriangles and ReadTrianglesWithNormals build object collections with one vertex per corner,
' while the private welders merge equal vertices through a dictionary and fill caller-supplied
' flat arrays plus a per-corner index list. Each reader in this file rewinds the streams it uses
' first, so a call does not depend on where an earlier one left them. The Extract methods are thin
' wrappers that pair a fill with the triangle or skipped counts.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

#Region "Face geometry Read"
    Friend Overrides Function ReadTriangles() As ReferenceGeometry.Triangle3DCollection
        Dim res As ReferenceGeometry.Triangle3DCollection
        Dim tmp As ReferenceGeometry.Triangle3D
        ' The collection is pre-sized to the triangle count; with zero triangles the loop below
        ' never runs and an empty collection is returned.
        res = New ReferenceGeometry.Triangle3DCollection(GetTriangleCount())
        ' Rewinding makes the index stream start at the first corner; it is then consumed strictly
        ' in order while the vertex stream is only repositioned by seeks.
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        Dim mStreamPosition As Integer
        Dim faceCount As Integer = GetTriangleCount()
        For i As Integer = 1 To faceCount
            ' An index is turned into a byte offset with a stride of 24 per vertex record, so
            ' index 5 seeks to byte 120.
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            ' Visual Basic evaluates arguments left to right, so the three reads yield X, Y and Z
            ' in stream order.
            Dim v1 As New ReferenceGeometry.Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            Dim v2 As New ReferenceGeometry.Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            Dim v3 As New ReferenceGeometry.Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
            tmp = New ReferenceGeometry.Triangle3D(v1, v2, v3)
            AddTriangle(res, tmp)
        Next

        Return res
    End Function
#End Region

#Region "Face And Normal geometry Read"
    ''' <summary>
    ''' Triangles with normals are read without welding the vertices.
    ''' </summary>
    Friend Overrides Function ReadTrianglesWithNormals() As ReferenceGeometry.Triangle3DWithNormalsCollection
        Dim res As ReferenceGeometry.Triangle3DWithNormalsCollection
        Dim tmp As ReferenceGeometry.Triangle3DWithNormals
        res = New ReferenceGeometry.Triangle3DWithNormalsCollection(GetTriangleCount())
        ' All four streams are rewound because position and normal indices are read in lockstep,
        ' one entry of each per corner.
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        Dim mStreamPosition As Integer
        Dim mNormalPosition As Integer
        Dim faceCount As Integer = GetTriangleCount()
        For i As Integer = 1 To faceCount
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            ' Normal indices are resolved separately from position indices, so a corner may pair
            ' any position with any normal record.
            mNormalPosition = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, mNormalPosition, System.IO.SeekOrigin.Begin)
            ' The three vertex-stream reads come before the three normal-stream reads in the
            ' argument list, which keeps position and normal coordinates in their constructor
            ' slots.
            Dim v1 As New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            mNormalPosition = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, mNormalPosition, System.IO.SeekOrigin.Begin)
            Dim v2 As New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            mNormalPosition = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, mNormalPosition, System.IO.SeekOrigin.Begin)
            Dim v3 As New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            tmp = New ReferenceGeometry.Triangle3DWithNormals(v1, v2, v3)
            AddTriangleWithNormals(res, tmp)
        Next

        Return res
    End Function
#End Region

    ''' <summary>
    ''' Thin wrapper; the filling of count, coordinates and indices is done entirely by
    ''' ReadIndexedVertices.
    ''' </summary>
    Friend Sub ExtractTriangles(ByRef count As Integer, ByVal coordinates As Double(), ByVal indices As Integer())
        ReadIndexedVertices(count, coordinates, indices)
    End Sub

    ''' <summary>
    ''' Fills data with interleaved position and normal values, six doubles per welded vertex, and
    ''' indices with one entry per corner.
    ''' </summary>
    Friend Sub ExtractIndexedTriangles(ByRef count As Integer, ByVal data As Double(), ByVal indices As Integer())
        WriteIndexedNormalData(count, data, indices)
    End Sub

    ''' <summary>
    ''' Fills separate position and normal arrays, three doubles per welded vertex in each, sharing
    ''' one vertex index.
    ''' </summary>
    Friend Sub ExtractVerticesWithNormals(ByRef count As Integer, ByVal positions As Double(), ByVal normals As Double(), ByVal indices As Integer())
        WeldVerticesWithNormals(count, positions, normals, indices)
    End Sub

    Friend Sub ExtractVerticesWithCount(ByRef count As Integer, ByRef triangleCount As Integer, ByVal positions As Double(), ByVal normals As Double(), ByVal indices As Integer())
        ' The triangle count is taken before welding; the welding itself rewinds the streams, so
        ' this order does not affect the result.
        triangleCount = GetTriangleCount()
        ExtractVerticesWithNormals(count, positions, normals, indices)
    End Sub

    Friend Sub ExtractTriangleSet(ByRef count As Integer, ByRef skippedCount As Integer, ByVal coordinates As Double(), ByVal indices As Integer())
        ' skippedCount is read only after the build call has run, so it reports on that build.
        BuildIndexedVertices(count, coordinates, indices)
        skippedCount = GetSkippedCount()
    End Sub

    Friend Sub ExtractTriangleSetWithNormals(ByRef count As Integer, ByRef skippedCount As Integer, ByVal coordinates As Double(), ByVal indices As Integer())
        BuildIndexedNormalVertices(count, coordinates, indices)
        skippedCount = GetSkippedCount()
    End Sub

    Friend Sub ExtractTriangleBlock(ByRef count As Integer, ByRef triangleCount As Integer, ByRef skippedCount As Integer, ByVal coordinates As Double(), ByVal indices As Integer(), ByVal faceIndices As Integer())
        ReadMeshFaces(count, coordinates, indices, faceIndices)
        skippedCount = GetSkippedCount()
        triangleCount = GetTriangleCount()
    End Sub

    Friend Sub ExtractVertexBlock(ByRef count As Integer, ByRef triangleCount As Integer, ByRef skippedCount As Integer, ByVal coordinates As Double(), ByVal indices As Integer(), ByVal faceIndices As Integer())
        ReadIndexedVerticesWithNormals(count, coordinates, indices, faceIndices)
        skippedCount = GetSkippedCount()
        triangleCount = GetTriangleCount()
    End Sub

    Friend Sub ExtractVertexBlockWithCounts(ByRef count As Integer, ByRef skippedCount As Integer, ByVal coordinates As Double(), ByVal indices As Integer(), ByVal faceIndices As Integer())
        ' The triangle count is required by ExtractVertexBlock but is discarded here; only count
        ' and skippedCount reach the caller.
        Dim triangleCount As Integer = 0
        ExtractVertexBlock(count, triangleCount, skippedCount, coordinates, indices, faceIndices)
    End Sub

    Friend Sub ExtractTriangleBlockWithCounts(ByRef count As Integer, ByRef skippedCount As Integer, ByVal coordinates As Double(), ByVal indices As Integer(), ByVal faceIndices As Integer())
        ' As in ExtractVertexBlockWithCounts, the triangle count is collected into a local and
        ' dropped.
        Dim triangleCount As Integer = 0
        ExtractTriangleBlock(count, triangleCount, skippedCount, coordinates, indices, faceIndices)
    End Sub

    ''' <summary>
    ''' positions and normals are passed ByRef, so ReadMeshWithNormals may hand back different array
    ''' instances than the ones supplied.
    ''' </summary>
    Friend Sub ExtractVertexDataWithCounts(ByRef count As Integer, ByRef skippedCount As Integer, ByRef positions As Double(), ByRef normals As Double(), ByVal indices As Integer(), ByVal faceIndices As Integer())
        ReadMeshWithNormals(count, positions, normals, indices, faceIndices)
        skippedCount = GetSkippedCount()
    End Sub

#Region "private"

#Region "Face And Normal geometry Read"
    Private Sub WeldVerticesWithNormals(ByRef count As Integer, ByVal positions As Double(), ByVal normals As Double(), ByVal indices As Integer())
        Dim mStreamPosition, mNormalPosition, nextIndex, lastCorner, pndx As Integer
        Dim vert As ReferenceGeometry.Vertex3DWithNormal
        Dim mpyVertDict As Dictionary(Of ReferenceGeometry.Vertex3DWithNormal, Integer)

        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        ' The dictionary maps each distinct vertex-with-normal to its compact index; whether two
        ' corners merge depends on how Vertex3DWithNormal compares as a key.
        mpyVertDict = New Dictionary(Of ReferenceGeometry.Vertex3DWithNormal, Integer)()
        ' Three corners per triangle: four triangles give lastCorner 11 and twelve iterations;
        ' zero triangles give -1, so the loop is skipped and no array is touched.
        lastCorner = GetTriangleCount() * 3 - 1
        For corner As Integer = 0 To lastCorner
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            mNormalPosition = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, mNormalPosition, System.IO.SeekOrigin.Begin)
            vert = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Dim indie As Integer = 0
            ' A repeated vertex reuses its earlier index, so, for example, two triangles sharing
            ' an edge with equal normals write only four new vertices instead of six.
            If mpyVertDict.TryGetValue(vert, indie) Then
                indices(corner) = indie
            Else
                ' nextIndex starts at zero, so the first new vertex goes to positions(0..2) and
                ' normals(0..2), the second to (3..5); the arrays must hold three doubles per
                ' distinct vertex and indices one entry per corner, or an IndexOutOfRangeException
                ' is thrown.
                pndx = nextIndex * 3
                positions(pndx) = vert.X
                positions(pndx + 1) = vert.Y
                positions(pndx + 2) = vert.Z
                normals(pndx) = vert.Xn
                normals(pndx + 1) = vert.Yn
                normals(pndx + 2) = vert.Zn
                ' indices is written for every corner, whether new or reused, so it ends up with
                ' triangle count times three entries in stream order.
                indices(corner) = nextIndex
                mpyVertDict.Add(vert, nextIndex)
                nextIndex += 1
            End If
        Next
        ' count comes from CountVertexWithNormalMap over the finished dictionary, not from
        ' nextIndex directly.
        count = CountVertexWithNormalMap(mpyVertDict)
    End Sub

    Private Sub WriteIndexedNormalData(ByRef count As Integer, ByVal data As Double(), ByVal indices As Integer())
        Dim mStreamPosition, mNormalPosition, nextIndex, lastCorner, pndx As Integer
        Dim vert As ReferenceGeometry.Vertex3DWithNormal
        Dim mpyVertDict As Dictionary(Of ReferenceGeometry.Vertex3DWithNormal, Integer)

        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        mpyVertDict = New Dictionary(Of ReferenceGeometry.Vertex3DWithNormal, Integer)()
        lastCorner = GetTriangleCount() * 3 - 1
        For corner As Integer = 0 To lastCorner
            mStreamPosition = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, mStreamPosition, System.IO.SeekOrigin.Begin)
            mNormalPosition = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, mNormalPosition, System.IO.SeekOrigin.Begin)
            vert = New ReferenceGeometry.Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
            Dim indie As Integer = 0
            If mpyVertDict.TryGetValue(vert, indie) Then
                indices(corner) = indie
            Else
                ' Six doubles per vertex are stored interleaved: nextIndex 2 gives pndx 12, with
                ' the position in data(12..14) and the normal in data(15..17).
                pndx = nextIndex * 6
                data(pndx) = vert.X
                data(pndx + 1) = vert.Y
                data(pndx + 2) = vert.Z
                data(pndx + 3) = vert.Xn
                data(pndx + 4) = vert.Yn
                data(pndx + 5) = vert.Zn
                indices(corner) = nextIndex
                mpyVertDict.Add(vert, nextIndex)
                nextIndex += 1
            End If
        Next
        ' As in WeldVerticesWithNormals, count is derived from the completed dictionary after
        ' every corner has been processed.
        count = CountVertexWithNormalMap(mpyVertDict)
    End Sub
#End Region
#End Region

End Class
End Namespace
