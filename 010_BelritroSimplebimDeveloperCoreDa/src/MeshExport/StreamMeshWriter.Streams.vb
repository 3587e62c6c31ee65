' Turns the writer's buffered mesh streams into indexed vertex data and writes them out as
' sections. Two deduplication routines read per-corner index pairs from faceIndexStream and
' headerStream, seek into vertexStream and normalStream by 24-byte records of three doubles, and
' collapse repeated vertices into a packed coordinate array plus a per-corner index array. The
' stream-creation routines choose index encodings from element counts and allocate the index
' buffers, setting indexEncoding and normalEncoding, which WriteSections later records so a reader
' knows the index widths. WriteSections emits header values and length-prefixed streams in a fixed
' order, branching on whether normals exist.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
Partial Friend NotInheritable Class StreamMeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

#Region "Vertex Indexes and Normals"

    ''' <summary>
    ''' Writes six doubles per distinct position-and-normal pair into coordinates and one index per
    ''' corner into indices, so coordinates must hold six slots per distinct pair and indices
    ''' GetSkippedCount() entries.
    ''' </summary>
    Private Sub BuildUniqueVerticesWithNormals(ByRef uniqueCount As Integer, coordinates() As Double, indices() As Integer)

        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim nextIndex As Integer
        Dim coordinateIndex As Integer
        Dim vertex As Vertex3DWithNormal
        Dim uniqueVertices As Dictionary(Of Vertex3DWithNormal, Integer)

        ' All four streams are rewound so corner i pairs with the i-th entry of both index
        ' streams; positions left over from writing would misalign the reads.
        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        uniqueVertices = New Dictionary(Of Vertex3DWithNormal, Integer)

        For i As Integer = 0 To GetSkippedCount() - 1
            ' Stored indices are scaled by 24 because each record is three 8-byte doubles, e.g.
            ' index 5 becomes byte offset 120; indexEncoding decides how many bytes ReadValue
            ' consumes per entry.
            vertexOffset = ReadValue(DirectCast(faceIndexStream, ContiguousMemoryStream), indexEncoding) * 24
            normalOffset = ReadValue(DirectCast(headerStream, ContiguousMemoryStream), normalEncoding) * 24

            ' A negative entry skips the lookup and is divided back by 24 before being stored, so
            ' a read value of -1 becomes -24 here and is stored as -1.
            If vertexOffset >= 0 Then
                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                ' Position doubles come first from vertexStream, then normal doubles from
                ' normalStream, read left to right.
                vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

                Dim existingIndex As Integer = 0
                ' New pairs get nextIndex in order of first appearance, so corners A, B, A receive
                ' 0, 1, 0 and coordinates stays densely packed.
                If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    indices(i) = existingIndex
                Else
                    ' Stride of six, so the third distinct pair starts at coordinates(12).
                    coordinateIndex = nextIndex * 6
                    coordinates(coordinateIndex) = vertex.X
                    coordinates(coordinateIndex + 1) = vertex.Y
                    coordinates(coordinateIndex + 2) = vertex.Z
                    coordinates(coordinateIndex + 3) = vertex.Xn
                    coordinates(coordinateIndex + 4) = vertex.Yn
                    coordinates(coordinateIndex + 5) = vertex.Zn

                    indices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                End If
            Else
                indices(i) = CInt(vertexOffset / 24)
            End If
        Next

        uniqueCount = CountVertexWithNormalMap(uniqueVertices)

    End Sub

    ''' <summary>
    ''' Same traversal, but the key holds only the position, so corners differing only in normal
    ''' share one index, and coordinates uses a stride of three.
    ''' </summary>
    Private Sub BuildUniqueVertices(ByRef uniqueCount As Integer, coordinates() As Double, indices() As Integer)

        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim nextIndex As Integer
        Dim coordinateIndex As Integer
        Dim vertex As Vertex3D
        Dim uniqueVertices As Dictionary(Of Vertex3D, Integer)

        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        uniqueVertices = New Dictionary(Of Vertex3D, Integer)

        For i As Integer = 0 To GetSkippedCount() - 1
            vertexOffset = ReadValue(DirectCast(faceIndexStream, ContiguousMemoryStream), indexEncoding) * 24
            normalOffset = ReadValue(DirectCast(headerStream, ContiguousMemoryStream), normalEncoding) * 24

            If vertexOffset >= 0 Then
                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))

                Dim existingIndex As Integer = 0
                If Not uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    ' Stride of three, so the fifth distinct position starts at coordinates(12).
                    coordinateIndex = nextIndex * 3
                    coordinates(coordinateIndex) = vertex.X
                    coordinates(coordinateIndex + 1) = vertex.Y
                    coordinates(coordinateIndex + 2) = vertex.Z

                    indices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                Else
                    indices(i) = existingIndex
                End If
            Else
                ' Negative entries are passed through unchanged, as in the variant with normals.
                indices(i) = CInt(vertexOffset / 24)
            End If
        Next

        uniqueCount = CountVertexIndexMap(uniqueVertices)

    End Sub

#End Region

#Region "Streams"

    ''' <summary>
    ''' normalStream becomes Nothing when normalCount is zero, which is why WriteSections writes it
    ''' only in its normals branch.
    ''' </summary>
    Private Sub CreateCoordinateStreams(vertexCount As Integer, normalCount As Integer)

        Dim vertexBytes As Integer = vertexCount * 24
        vertexStream = New ContiguousMemoryStream()

        If normalCount > 0 Then
            Dim normalBytes As Integer = normalCount * 24
            normalStream = New ContiguousMemoryStream()
        Else
            normalStream = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The chosen encoding acts as a byte width per index: 100 faces with a width of 2 give 100 * 3
    ''' * 2 = 600 bytes.
    ''' </summary>
    Private Sub CreateFaceIndexStreams(faceCount As Integer, vertexCount As Integer, normalCount As Integer)

        indexEncoding = ParseEnumValue(vertexCount, indexEncoding)
        Dim vertexIndexBytes As Integer = faceCount * 3 * indexEncoding
        indexStream = New ContiguousMemoryStream(vertexIndexBytes)

        ' Without normals the normal index stream and its encoding are left as they were.
        If normalCount > 0 Then
            normalEncoding = ParseEnumValue(normalCount, normalEncoding)
            Dim normalIndexBytes As Integer = faceCount * 3 * normalEncoding
            normalIndexStream = New ContiguousMemoryStream(normalIndexBytes)
        End If

    End Sub

    ''' <summary>
    ''' Per-corner variant: one index per corner instead of three per face, with faceEncoding copied
    ''' from indexEncoding; faceIndexStream and headerStream are the streams the deduplication
    ''' routines later read.
    ''' </summary>
    Private Sub CreateCornerIndexStreams(cornerCount As Integer, vertexCount As Integer, normalCount As Integer)

        indexEncoding = ParseEnumValue(vertexCount, indexEncoding)
        faceEncoding = indexEncoding
        Dim vertexIndexBytes As Integer = cornerCount * indexEncoding
        faceIndexStream = New ContiguousMemoryStream()

        If normalCount > 0 Then
            normalEncoding = ParseEnumValue(normalCount, normalEncoding)
            Dim normalIndexBytes As Integer = cornerCount * normalEncoding
            headerStream = New ContiguousMemoryStream(normalIndexBytes)
        End If

    End Sub

#End Region

    Friend Function bruu68GcO6() As Boolean
        Return p4burdKNC9
    End Function

#Region "Save Mesh"

    ''' <summary>
    ''' A reader must consume these values in exactly this order, using the encoding bytes to know
    ''' the width of each stored index.
    ''' </summary>
    Friend Sub WriteSections(writer As StreamSectionWriter)

        WriteInt32(writer, GetPhase())

        If HasNormals() Then
            WriteBoolean(writer, True)
            WriteByte(writer, indexEncoding)
            WriteByte(writer, normalEncoding)

            ' Every stream is preceded by its byte length as an Int32; CInt throws
            ' OverflowException if a length exceeds the Int32 range.
            WriteInt32(writer, CInt(GetStreamLength(vertexStream)))
            WriteStream(writer, vertexStream)
            WriteInt32(writer, CInt(GetStreamLength(normalStream)))
            WriteStream(writer, normalStream)

            WriteInt32(writer, GetTriangleCount())
            WriteInt32(writer, CInt(GetStreamLength(indexStream)))
            WriteStream(writer, indexStream)
            WriteInt32(writer, CInt(GetStreamLength(normalIndexStream)))
            WriteStream(writer, normalIndexStream)

            ' Add Faces and Vertices
            If faceIndexStream Is Nothing OrElse GetStreamLength(faceIndexStream) = 0 Then
                ' -1 takes the place of the corner count to signal that no corner sections follow.
                WriteInt32(writer, -1)
            Else
                WriteInt32(writer, GetSkippedCount())
                WriteInt32(writer, NormalCount())
                WriteInt32(writer, CInt(GetStreamLength(faceIndexStream)))
                WriteStream(writer, faceIndexStream)
                WriteInt32(writer, CInt(GetStreamLength(headerStream)))
                WriteStream(writer, headerStream)
            End If
        Else
            ' Without normals only indexEncoding is written and every normal stream is omitted,
            ' giving a shorter layout.
            WriteBoolean(writer, False)
            WriteByte(writer, indexEncoding)

            WriteInt32(writer, CInt(GetStreamLength(vertexStream)))
            WriteStream(writer, vertexStream)

            WriteInt32(writer, GetTriangleCount())
            WriteInt32(writer, CInt(GetStreamLength(indexStream)))
            WriteStream(writer, indexStream)

            If faceIndexStream Is Nothing OrElse GetStreamLength(faceIndexStream) = 0 Then
                WriteInt32(writer, -1)
            Else
                ' Mirrors the normals branch but omits headerStream, which is created only when
                ' normals exist.
                WriteInt32(writer, GetSkippedCount())
                WriteInt32(writer, NormalCount())
                WriteInt32(writer, CInt(GetStreamLength(faceIndexStream)))
                WriteStream(writer, faceIndexStream)
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
