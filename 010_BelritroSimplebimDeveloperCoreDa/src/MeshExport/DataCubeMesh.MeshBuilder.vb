' Builds mesh geometry in in-memory streams and writes it out as sections. The construction
' methods create the vertex, normal, index, face and header streams and choose each index encoding
' from the largest index it must hold. The build methods read the face-index and header streams in
' step and look up 24-byte records of three doubles in the vertex and normal streams. They merge
' repeated vertices into flat arrays plus an index per entry. The streams and encodings are class
' fields, so they must exist before the build methods or WriteSections read them.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

#Region "Vertices"
    ''' <summary>
    ''' Fills vertices with six doubles per distinct vertex (position, then normal) and gives each
    ''' of the GetSkippedCount() entries an index into it. Vertices and indices must already be
    ''' large enough.
    ''' </summary>
    Private Sub BuildIndexedNormalVertices(ByRef uniqueCount As Integer, vertices As Double(), indices As Integer())
        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim nextIndex As Integer
        Dim vertex As Vertex3DWithNormal
        Dim vertexMap As Dictionary(Of Vertex3DWithNormal, Integer)
        Dim lastIndex As Integer
        Dim baseIndex As Integer

        ' All four streams are read sequentially or by absolute seeks, so they are rewound first
        ' to start from the first entry.
        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        vertexMap = New Dictionary(Of Vertex3DWithNormal, Integer)()
        lastIndex = GetSkippedCount() - 1
        For position As Integer = 0 To lastIndex
            ' Each entry is a record number; three doubles take 24 bytes, so record 5 starts at
            ' byte 120.
            vertexOffset = ReadValue(faceIndexStream, indexEncoding) * 24
            normalOffset = ReadValue(headerStream, normalEncoding) * 24
            If vertexOffset >= 0 Then
                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)
                ' The key holds both the position and the normal, so one point with two different
                ' normals becomes two vertices.
                vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
                Dim existingIndex As Integer = 0
                If vertexMap.TryGetValue(vertex, existingIndex) Then
                    indices(position) = existingIndex
                Else
                    ' With entries 5, 5, 2, record 5 becomes vertex 0 at slots 0 to 5, the repeat
                    ' reuses 0, and record 2 becomes vertex 1 at slots 6 to 11, giving indices 0,
                    ' 0, 1.
                    baseIndex = nextIndex * 6
                    vertices(baseIndex) = vertex.X
                    vertices(baseIndex + 1) = vertex.Y
                    vertices(baseIndex + 2) = vertex.Z
                    vertices(baseIndex + 3) = vertex.Xn
                    vertices(baseIndex + 4) = vertex.Yn
                    vertices(baseIndex + 5) = vertex.Zn
                    indices(position) = nextIndex
                    vertexMap.Add(vertex, nextIndex)
                    nextIndex += 1
                End If
            Else
                ' A negative entry is passed through unchanged: -1 gives an offset of -24, and -24
                ' / 24 gives -1 again.
                indices(position) = CInt(RoundToNearest(vertexOffset / 24))
            End If
        Next
        uniqueCount = CountVertexWithNormalMap(vertexMap)
    End Sub

    ''' <summary>
    ''' Works like BuildIndexedNormalVertices, but the key is the position alone and three doubles
    ''' are stored per vertex. The normal stream is sought but never read, so points that differ
    ''' only in normal share one index.
    ''' </summary>
    Private Sub BuildIndexedVertices(ByRef uniqueCount As Integer, vertices As Double(), indices As Integer())
        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim nextIndex As Integer
        Dim vertex As Vertex3D
        Dim vertexMap As Dictionary(Of Vertex3D, Integer)
        Dim lastIndex As Integer
        Dim baseIndex As Integer

        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)
        vertexMap = New Dictionary(Of Vertex3D, Integer)()
        lastIndex = GetSkippedCount() - 1
        For position As Integer = 0 To lastIndex
            vertexOffset = ReadValue(faceIndexStream, indexEncoding) * 24
            normalOffset = ReadValue(headerStream, normalEncoding) * 24
            If vertexOffset >= 0 Then
                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)
                vertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
                Dim existingIndex As Integer = 0
                If vertexMap.TryGetValue(vertex, existingIndex) Then
                    indices(position) = existingIndex
                Else
                    baseIndex = nextIndex * 3
                    vertices(baseIndex) = vertex.X
                    vertices(baseIndex + 1) = vertex.Y
                    vertices(baseIndex + 2) = vertex.Z
                    indices(position) = nextIndex
                    vertexMap.Add(vertex, nextIndex)
                    nextIndex += 1
                End If
            Else
                indices(position) = CInt(RoundToNearest(vertexOffset / 24))
            End If
        Next
        uniqueCount = CountVertexIndexMap(vertexMap)
    End Sub
#End Region

#Region "Construction"
    ''' <summary>
    ''' The normal stream is left as Nothing when there are no normals. Code that later uses
    ''' normalStream has to allow for that.
    ''' </summary>
    Private Sub InitializeStreams(pointCount As Integer, normalCount As Integer)
        Dim vertexCapacity As Integer = pointCount * 24
        vertexStream = New ContiguousMemoryStream()
        If normalCount > 0 Then
            Dim normalCapacity As Integer = normalCount * 24
            normalStream = New ContiguousMemoryStream()
        Else
            normalStream = Nothing
        End If
    End Sub

    Private Sub CreateIndexStreams(triangleCount As Integer, maxIndex As Integer, maxNormalIndex As Integer)
        Dim indexCapacity As Integer
        Dim normalIndexCapacity As Integer
        ' The encoding's numeric value is used as bytes per index. For example, 100 triangles at a
        ' value of 2 reserve 100 × 3 × 2 = 600 bytes.
        indexEncoding = ParseEnumValue(maxIndex, indexEncoding)
        indexCapacity = triangleCount * 3 * CByte(indexEncoding)
        indexStream = New ContiguousMemoryStream(indexCapacity)
        ' When maxNormalIndex is 0 or less, normalEncoding and normalIndexStream keep whatever
        ' values they already had.
        If maxNormalIndex > 0 Then
            normalEncoding = ParseEnumValue(maxNormalIndex, normalEncoding)
            normalIndexCapacity = triangleCount * 3 * CByte(normalEncoding)
            normalIndexStream = New ContiguousMemoryStream(normalIndexCapacity)
        End If
    End Sub

    Private Sub CreateFaceStreams(faceCount As Integer, maxIndex As Integer, maxNormalIndex As Integer)
        Dim headerCapacity As Integer
        faceEncoding = ParseEnumValueFallback(maxIndex, faceEncoding)
        Dim faceCapacity As Integer = faceCount * CByte(faceEncoding)
        faceIndexStream = New ContiguousMemoryStream()
        If maxNormalIndex > 0 Then
            ' This assigns the same normalEncoding field that CreateIndexStreams sets. The build
            ' methods read the header stream with it, so both calls must agree on it.
            normalEncoding = ParseEnumValue(maxNormalIndex, normalEncoding)
            headerCapacity = faceCount * CByte(normalEncoding)
            headerStream = New ContiguousMemoryStream(headerCapacity)
        End If
    End Sub
#End Region

#Region "Serialization"
    ''' <summary>
    ''' The output order is fixed: phase, a normals flag, the encodings, then each stream as an
    ''' Int32 length followed by its bytes. A reader must consume the fields in exactly this order.
    ''' </summary>
    Friend Sub WriteSections(writer As StreamSectionWriter)
        WriteInt32(writer, GetPhase())
        If HasNormals() Then
            WriteBoolean(writer, True)
            WriteByte(writer, CByte(indexEncoding))
            WriteByte(writer, CByte(normalEncoding))
            ' Lengths are written as Int32, so CInt throws an OverflowException for a stream
            ' longer than Int32.MaxValue bytes.
            WriteInt32(writer, CInt(GetStreamLength(vertexStream)))
            WriteStream(writer, vertexStream)
            WriteInt32(writer, CInt(GetStreamLength(normalStream)))
            WriteStream(writer, normalStream)
            WriteInt32(writer, GetTriangleCount())
            WriteInt32(writer, CInt(GetStreamLength(indexStream)))
            WriteStream(writer, indexStream)
            WriteInt32(writer, CInt(GetStreamLength(normalIndexStream)))
            WriteStream(writer, normalIndexStream)
            ' A -1 length stands in for the face section when it is missing or empty. When normals
            ' are present, the header stream follows the face stream.
            If faceIndexStream IsNot Nothing AndAlso GetStreamLength(faceIndexStream) <> 0L Then
                WriteInt32(writer, CInt(GetStreamLength(faceIndexStream)))
                WriteStream(writer, faceIndexStream)
                WriteInt32(writer, CInt(GetStreamLength(headerStream)))
                WriteStream(writer, headerStream)
            Else
                WriteInt32(writer, -1)
            End If
        Else
            ' Without normals, only the index encoding, the vertex, the triangle count, the index
            ' and the optional face section are written.
            WriteBoolean(writer, False)
            WriteByte(writer, CByte(indexEncoding))
            WriteInt32(writer, CInt(GetStreamLength(vertexStream)))
            WriteStream(writer, vertexStream)
            WriteInt32(writer, GetTriangleCount())
            WriteInt32(writer, CInt(GetStreamLength(indexStream)))
            WriteStream(writer, indexStream)
            If faceIndexStream IsNot Nothing AndAlso GetStreamLength(faceIndexStream) <> 0L Then
                WriteInt32(writer, CInt(GetStreamLength(faceIndexStream)))
                WriteStream(writer, faceIndexStream)
            Else
                WriteInt32(writer, -1)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
