Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.Cube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

    ''' <summary>
    ''' Reads one geometry section in a fixed field order into the writer's streams and counts. Each
    ''' block is a 32-bit byte length followed by that many bytes, so reading any field out of order
    ''' would shift every later field. Single-precision sections are widened at the end, so later
    ''' readers can assume 24-byte vertex records whatever the section kind.
    ''' </summary>
    Friend Sub ReadSection(ByVal reader As StreamSectionReader, ByVal kind As SectionType)
        Dim vertexBytes As Integer
        Dim vertices As Integer
        Dim normalBytes As Integer
        Dim triangles As Integer
        Dim indexBytes As Integer
        Dim normalIndexBytes As Integer
        Dim faceIndexBytes As Integer
        Dim headerBytes As Integer
        Dim isSinglePrecision As Boolean
        Dim vertexStride As Integer

        ' The three float kinds store each vertex as three 4-byte singles (12 bytes). Every other
        ' kind stores three 8-byte doubles (24 bytes).
        If kind = SectionType.GEOMETRY_CUBE_FLOAT OrElse kind = SectionType.GEOMETRY_CUBE_FLOAT_COMPACT OrElse kind = SectionType.GEOMETRY_CUBE_FLOAT_INDEXED Then
            isSinglePrecision = True
            vertexStride = 12
        Else
            isSinglePrecision = False
            vertexStride = 24
        End If

        ' True selects the layout that also carries a normal encoding, a normal block and a normal
        ' index block. False selects the shorter layout that has only positions and indices.
        If ReadBooleanValue(reader) Then
            indexEncoding = CType(ReadByteValue(reader), MeshEncoding.ElementKind)
            normalEncoding = CType(ReadByteValue(reader), MeshEncoding.ElementKind)

            vertexBytes = ReadInt32Value(reader)
            vertexStream = ReadStreamBlock(reader, vertexBytes)
            ' The vertex count is derived from the byte length. For example, 240 bytes of doubles
            ' give 240 / 24 = 10 vertices, and 120 bytes of singles give 120 / 12 = 10. The "/" is
            ' floating division, so a length that is not a multiple of the stride is rounded
            ' rather than truncated.
            vertices = CInt(RoundToNearest(vertexBytes / vertexStride))
            SetVertexCount(vertices)

            normalBytes = ReadInt32Value(reader)
            normalStream = ReadStreamBlock(reader, normalBytes)

            triangles = ReadInt32Value(reader)
            SetTriangleCount(triangles)

            indexBytes = ReadInt32Value(reader)
            indexStream = ReadStreamBlock(reader, indexBytes)

            normalIndexBytes = ReadInt32Value(reader)
            normalIndexStream = ReadStreamBlock(reader, normalIndexBytes)

            ' Every kind except the two plain float kinds carries a face index block,
            ' FLOAT_INDEXED included.
            If kind <> SectionType.GEOMETRY_CUBE_FLOAT AndAlso kind <> SectionType.GEOMETRY_CUBE_FLOAT_COMPACT Then
                faceIndexBytes = ReadInt32Value(reader)
                ' A length of -1 means there is no face index data and nothing else follows. A
                ' length of 0 also means no face index data, but a header length still follows.
                ' That length is consumed to keep the reader aligned, even though no header bytes
                ' are read after it.
                If faceIndexBytes = -1 Then
                    faceIndexStream = Nothing
                    headerStream = Nothing
                ElseIf faceIndexBytes = 0 Then
                    headerBytes = ReadInt32Value(reader)
                    faceIndexStream = Nothing
                    headerStream = Nothing
                Else
                    ' The skipped count is the face index byte length divided by the numeric value
                    ' of indexEncoding. For example, 400 bytes with a value of 4 gives 100.
                    SetSkippedCount(CInt(RoundToNearest(faceIndexBytes / CByte(indexEncoding))))
                    faceIndexStream = ReadStreamBlock(reader, faceIndexBytes)
                    headerBytes = ReadInt32Value(reader)
                    headerStream = ReadStreamBlock(reader, headerBytes)
                End If
            End If
        Else
            indexEncoding = CType(ReadByteValue(reader), MeshEncoding.ElementKind)

            vertexBytes = ReadInt32Value(reader)
            vertexStream = ReadStreamBlock(reader, vertexBytes)
            vertices = CInt(RoundToNearest(vertexBytes / vertexStride))
            SetVertexCount(vertices)

            triangles = ReadInt32Value(reader)
            SetTriangleCount(triangles)

            indexBytes = ReadInt32Value(reader)
            indexStream = ReadStreamBlock(reader, indexBytes)

            If kind <> SectionType.GEOMETRY_CUBE_FLOAT AndAlso kind <> SectionType.GEOMETRY_CUBE_FLOAT_COMPACT Then
                faceIndexBytes = ReadInt32Value(reader)
                ' This layout has no separate -1 and 0 cases and no header block. Any length below
                ' 1 leaves the face index stream empty and the skipped count unchanged.
                If faceIndexBytes >= 1 Then
                    SetSkippedCount(CInt(RoundToNearest(faceIndexBytes / CByte(indexEncoding))))
                    faceIndexStream = ReadStreamBlock(reader, faceIndexBytes)
                Else
                    faceIndexStream = Nothing
                End If
            End If
        End If

        ' Widening runs only after all blocks are read. Afterwards vertexStream holds 24-byte
        ' records like the double kinds, which is what the readers' index * 24 seeks require.
        If isSinglePrecision Then
            vertexStream = EncodeFloatSamples(vertexStream)
            normalStream = EncodeShortSamples(normalStream)
        End If
    End Sub

    ''' <summary>
    ''' Widens each 4-byte single to an 8-byte double, so the target's capacity starts at twice the
    ''' source length. One vertex's 12 bytes become 24. A Nothing source gives a Nothing result.
    ''' </summary>
    Private Function EncodeFloatSamples(ByVal source As ContiguousMemoryStream) As ContiguousMemoryStream
        Dim result As ContiguousMemoryStream
        Dim target As ContiguousMemoryStream
        Dim sourceReader As BinaryReader
        Dim targetWriter As BinaryWriter

        Dim sample As Single
        Dim sampleCount As Integer
        Dim i As Integer

        If source Is Nothing Then
            result = Nothing
        Else
            target = New ContiguousMemoryStream(CInt(GetStreamLength(source) * 2L))
            sourceReader = New BinaryReader(source)
            ' Both streams are rewound first. This way the whole source is converted wherever an
            ' earlier read left it, and the output starts at byte 0.
            SeekBaseStream(GetReaderBaseStream(sourceReader), 0L, SeekOrigin.Begin)
            targetWriter = New BinaryWriter(target)
            SeekBaseStream(GetWriterBaseStream(targetWriter), 0L, SeekOrigin.Begin)
            ' For example, a 36-byte source gives 9 samples, which is 3 vertices.
            sampleCount = CInt(RoundToNearest(GetStreamLength(source) / 4.0))
            For i = 1 To sampleCount
                sample = ReadSingleValue(sourceReader)
                WriteDoubleValue(targetWriter, sample)
            Next
            result = target
        End If

        Return result
    End Function

    ''' <summary>
    ''' Turns each 2-byte signed short into a double divided by 10000, so 10000 becomes 1.0 and
    ''' -5000 becomes -0.5. Two bytes become eight, so the capacity is four times the source. A
    ''' 6-byte triple therefore becomes the 24-byte record the normal readers seek by. In the layout
    ''' without normal data, normalStream is not assigned in ReadSection, so this call works on
    ''' whatever value it already held.
    ''' </summary>
    Private Function EncodeShortSamples(ByVal source As ContiguousMemoryStream) As ContiguousMemoryStream
        Dim result As ContiguousMemoryStream
        Dim target As ContiguousMemoryStream
        Dim sourceReader As BinaryReader
        Dim targetWriter As BinaryWriter

        Dim sample As Short
        Dim sampleCount As Integer
        Dim i As Integer

        If source Is Nothing Then
            result = Nothing
        Else
            target = New ContiguousMemoryStream(CInt(GetStreamLength(source) * 4L))
            sourceReader = New BinaryReader(source)
            SeekBaseStream(GetReaderBaseStream(sourceReader), 0L, SeekOrigin.Begin)
            targetWriter = New BinaryWriter(target)
            SeekBaseStream(GetWriterBaseStream(targetWriter), 0L, SeekOrigin.Begin)
            sampleCount = CInt(RoundToNearest(GetStreamLength(source) / 2.0))
            For i = 1 To sampleCount
                sample = ReadInt16Value(sourceReader)
                WriteDoubleValue(targetWriter, sample / 10000.0)
            Next
            result = target
        End If

        Return result
    End Function

    ''' <summary>
    ''' Replaces each stream whose capacity differs from its length with one built over the same
    ''' buffer, limited to the used length. It returns how far the total capacity fell. For example,
    ''' a stream with capacity 256 and length 200 contributes 56. Streams already at their exact
    ''' size are left alone. The header stream is not part of either the checks or the total.
    ''' </summary>
    Friend Overrides Function Optimize() As Long
        Dim lengthBefore As Long = TotalStreamLength

        If vertexStream IsNot Nothing AndAlso GetStreamCapacity(vertexStream) <> GetStreamLength(vertexStream) Then
            vertexStream = New ContiguousMemoryStream(DirectCast(GetStreamBuffer(vertexStream), Byte()), 0, CInt(GetStreamLength(vertexStream)))
        End If

        If normalStream IsNot Nothing AndAlso GetStreamCapacity(normalStream) <> GetStreamLength(normalStream) Then
            normalStream = New ContiguousMemoryStream(DirectCast(GetStreamBuffer(normalStream), Byte()), 0, CInt(GetStreamLength(normalStream)))
        End If

        If indexStream IsNot Nothing AndAlso GetStreamCapacity(indexStream) <> GetStreamLength(indexStream) Then
            indexStream = New ContiguousMemoryStream(DirectCast(GetStreamBuffer(indexStream), Byte()), 0, CInt(GetStreamLength(indexStream)))
        End If

        If normalIndexStream IsNot Nothing AndAlso GetStreamCapacity(normalIndexStream) <> GetStreamLength(normalIndexStream) Then
            normalIndexStream = New ContiguousMemoryStream(DirectCast(GetStreamBuffer(normalIndexStream), Byte()), 0, CInt(GetStreamLength(normalIndexStream)))
        End If

        If faceIndexStream IsNot Nothing AndAlso GetStreamCapacity(faceIndexStream) <> GetStreamLength(faceIndexStream) Then
            faceIndexStream = New ContiguousMemoryStream(DirectCast(GetStreamBuffer(faceIndexStream), Byte()), 0, CInt(GetStreamLength(faceIndexStream)))
        End If

        Dim lengthAfter As Long = TotalStreamLength

        Return lengthBefore - lengthAfter
    End Function

    ''' <summary>
    ''' Sums the capacities, not the lengths, of the five streams and skips any that are Nothing.
    ''' Optimize compares this total before and after its replacements.
    ''' </summary>
    Private ReadOnly Property TotalStreamLength As Long
        Get
            Dim total As Long
            total = 0L
            If vertexStream IsNot Nothing Then
                total = total + GetStreamCapacity(vertexStream)
            End If
            If normalStream IsNot Nothing Then
                total = total + GetStreamCapacity(normalStream)
            End If
            If indexStream IsNot Nothing Then
                total = total + GetStreamCapacity(indexStream)
            End If
            If normalIndexStream IsNot Nothing Then
                total = total + GetStreamCapacity(normalIndexStream)
            End If
            If faceIndexStream IsNot Nothing Then
                total = total + GetStreamCapacity(faceIndexStream)
            End If
            Return total
        End Get
    End Property

    ''' <summary>
    ''' The shared helpers below take Object and DirectCast it to one concrete type. Passing any
    ''' other type throws InvalidCastException instead of converting.
    ''' </summary>
    Friend Shared Sub CloseStream(ByVal stream As Object)
        DirectCast(stream, Stream).Close()
    End Sub

    Friend Shared Function CountVertexIndexMap(ByVal map As Object) As Integer
        Return DirectCast(map, Dictionary(Of Vertex3D, Integer)).Count
    End Function

    Friend Shared Function CountVertices(ByVal list As Object) As Integer
        Return DirectCast(list, List(Of Vertex3D)).Count
    End Function

    Friend Shared Sub WriteDouble2(ByVal target As Object, ByVal item As Double)
        DirectCast(target, ContiguousMemoryStream).WriteDouble(item)
    End Sub

    Friend Shared Function CountNormalVertexMap(ByVal map As Object) As Integer
        Return DirectCast(map, Dictionary(Of VertexNormal3D, Integer)).Count
    End Function

    Friend Shared Function CountNormals(ByVal list As Object) As Integer
        Return DirectCast(list, List(Of VertexNormal3D)).Count
    End Function

    ''' <summary>
    ''' NaN compares unequal even to itself, so an equality test cannot detect it and IsNaN is
    ''' needed.
    ''' </summary>
    Friend Shared Function IsNotANumber(ByVal value As Double) As Boolean
        Return [Double].IsNaN(value)
    End Function

    ''' <summary>
    ''' The stream must be a MemoryStream or derive from one, and setting Position does not check
    ''' the value against the length.
    ''' </summary>
    Friend Shared Sub SetStreamPosition(ByVal stream As Object, ByVal position As Long)
        DirectCast(stream, MemoryStream).Position = position
    End Sub

    Friend Shared Function SeekStream(ByVal stream As Object, ByVal offset As Long, ByVal origin As SeekOrigin) As Long
        Return DirectCast(stream, MemoryStream).Seek(offset, origin)
    End Function

    Friend Shared Function ReadDouble2(ByVal source As Object) As Double
        Return DirectCast(source, ContiguousMemoryStream).ReadDouble()
    End Function

    Friend Shared Sub AddTriangle(ByVal collection As Object, ByVal item As Triangle3D)
        DirectCast(collection, Triangle3DCollection).Add(item)
    End Sub

    Friend Shared Sub AddTriangleWithNormals(ByVal collection As Object, ByVal item As Triangle3DWithNormals)
        DirectCast(collection, Triangle3DWithNormalsCollection).Add(item)
    End Sub

    Friend Shared Function CountVertexWithNormalMap(ByVal map As Object) As Integer
        Return DirectCast(map, Dictionary(Of Vertex3DWithNormal, Integer)).Count
    End Function

    ''' <summary>
    ''' Math.Round with no mode rounds halves to even, so 2.5 gives 2 and 3.5 gives 4. This rounding
    ''' decides the vertex, sample and skipped counts above whenever a byte length is not an exact
    ''' multiple.
    ''' </summary>
    Friend Shared Function RoundToNearest(ByVal value As Double) As Double
        Return System.Math.Round(value)
    End Function

    ''' <summary>
    ''' Convert.ToInt64 on a Long returns the value unchanged.
    ''' </summary>
    Friend Shared Function ToInt64Value(ByVal value As Long) As Long
        Return Convert.ToInt64(value)
    End Function

    Friend Shared Function CountVertexLongMap(ByVal map As Object) As Integer
        Return DirectCast(map, Dictionary(Of Vertex3D, Long)).Count
    End Function

    Friend Shared Function CountVertexNormalLongMap(ByVal map As Object) As Integer
        Return DirectCast(map, Dictionary(Of Vertex3DWithNormal, Long)).Count
    End Function

    ''' <summary>
    ''' Convert.ToUInt32 throws OverflowException for negative values or values above
    ''' UInteger.MaxValue; it does not wrap.
    ''' </summary>
    Friend Shared Function ConvertLongToUInt(ByVal value As Long) As UInteger
        Return Convert.ToUInt32(value)
    End Function

    Friend Shared Function ConvertIntToUInt(ByVal value As Integer) As UInteger
        Return Convert.ToUInt32(value)
    End Function

    ''' <summary>
    ''' For a Double, Convert.ToUInt32 first rounds to the nearest integer, with halves going to
    ''' even, and then checks the range. So -0.4 rounds to 0 and succeeds, while -0.6 throws.
    ''' </summary>
    Friend Shared Function ConvertDoubleToUInt(ByVal value As Double) As UInteger
        Return Convert.ToUInt32(value)
    End Function

    Friend Shared Function CountVertexNormalUIntMap(ByVal map As Object) As Integer
        Return DirectCast(map, Dictionary(Of Vertex3DWithNormal, UInteger)).Count
    End Function

    Friend Shared Function GetX(ByVal vector As Object) As Double
        Return DirectCast(vector, Vector3).mX
    End Function

    Friend Shared Function GetY(ByVal vector As Object) As Double
        Return DirectCast(vector, Vector3).mY
    End Function

    Friend Shared Function GetZ(ByVal vector As Object) As Double
        Return DirectCast(vector, Vector3).mZ
    End Function

    ''' <summary>
    ''' The matrix is cast to a flat Double array here, whereas GetRotation below expects a Matrix4.
    ''' </summary>
    Friend Shared Function CheckIdentityMatrix(ByVal matrix As Object) As Boolean
        Return ActorHelper.IsIdentityMatrix(DirectCast(matrix, Double()))
    End Function

    Friend Shared Function GetRotation(ByVal matrix As Object) As Object

        Return DirectCast(matrix, Matrix4).GetRotationMatrix()

    End Function
End Class

End Namespace
