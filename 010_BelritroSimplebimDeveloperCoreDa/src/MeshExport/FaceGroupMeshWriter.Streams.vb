Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Cube
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
Partial Friend NotInheritable Class FaceGroupMeshWriter
    Inherits BoundingBoxGeometry.AbstractVerticiesAndFacesGroup
    ''' <summary>
    ''' Within this file only bjd assigns this field, always to a new ContiguousMemoryStream.
    ''' </summary>
    Private ncCR38amg As Object

    ''' <summary>
    ''' Works like BuildIndexedVertices but walks GetFaceIndiciesCount(Me) entries of
    ''' faceIndexStream and headerStream, so the caller sizes indices to that count and vertices to
    ''' 3 doubles per unique position.
    ''' </summary>
    Private Sub bjb(ByRef uniqueVertexCount As Integer, ByVal vertices As Double(), ByVal indices As Integer())
        Dim index, normalOffset As Integer
        Dim vertex As Vertex3D
        Dim uniqueIndex As Integer
        Dim lookup As Dictionary(Of Vertex3D, Integer)
        Dim vertexOffset, baseIndex As Integer

        ' Returning here happens before the streams are rewound, so the arrays are left untouched
        ' and uniqueVertexCount keeps whatever value the caller passed in.
        If HiddenStrings.TextsAndFlags.GetFlag(1352) Then Return

        ' Rewinding every stream first lets this method run again after other readers have moved
        ' the positions.
        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        lookup = New Dictionary(Of Vertex3D, Integer)
        For index = 0 To GetFaceIndiciesCount(Me) - 1
            ' Both index streams are read for every entry, negative ones included, so they stay in
            ' step: entry k of faceIndexStream pairs with entry k of headerStream.
            vertexOffset = ReadValue(Me, faceIndexStream, indexEncoding) * 24
            normalOffset = ReadValue(Me, headerStream, normalEncoding) * 24
            ' A negative value is not treated as a vertex reference. No seek is made, no position
            ' is read and the lookup is not touched.
            If vertexOffset >= 0 Then
                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                ' The normal stream is positioned here, but only the position feeds the key, so
                ' corners at the same point merge whatever their normals are.
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3D(
                        ReadDouble2(vertexStream),
                        ReadDouble2(vertexStream),
                        ReadDouble2(vertexStream))

                Dim existingIndex As Integer = 0
                If lookup.TryGetValue(vertex, existingIndex) Then
                    indices(index) = existingIndex
                Else
                    ' Slots fill densely from 0, so the third unique position (uniqueIndex 2)
                    ' starts at element 6.
                    baseIndex = uniqueIndex * 3
                    vertices(baseIndex) = vertex.X
                    vertices(baseIndex + 1) = vertex.Y
                    vertices(baseIndex + 2) = vertex.Z
                    indices(index) = uniqueIndex

                    lookup.Add(vertex, uniqueIndex)
                    uniqueIndex += 1
                End If
            Else
                ' Dividing by 24 undoes the multiplication above, so the raw value passes through.
                ' A stored -1 gives an offset of -24, -24 / 24 = -1.0, and indices gets -1 without
                ' using a unique slot.
                indices(index) = CInt(Fix(RoundToNearest(vertexOffset / 24.0)))
            End If
        Next

        ' The lookup holds one key for each slot filled above, which is what the count is taken
        ' from.
        uniqueVertexCount = CountVertexIndexMap(lookup)
    End Sub

    ''' <summary>
    ''' The vertex stream is always replaced. The normal stream becomes Nothing when normalCount is
    ''' zero or negative. Each record is the 24 bytes the readers seek by.
    ''' </summary>
    Private Sub InitializeStreams(ByVal vertexCount As Integer, ByVal normalCount As Integer)
        Dim normalBytes As Integer
        Dim vertexBytes As Integer = vertexCount * 24

        vertexStream = New ContiguousMemoryStream()

        If normalCount > 0 Then
            normalBytes = normalCount * 24
            normalStream = New ContiguousMemoryStream()
        Else
            normalStream = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The encoding chosen for vertexCount also serves as the number of bytes per index. For
    ''' example, 10 triangles at an encoding value of 2 reserve 10 * 3 * 2 = 60 bytes.
    ''' </summary>
    Private Sub CreateIndexStreams(ByVal triangleCount As Integer, ByVal vertexCount As Integer, ByVal normalCount As Integer)
        Dim normalIndexBytes, vertexIndexBytes As Integer

        indexEncoding = ParseEnumValue(Me, vertexCount)
        vertexIndexBytes = triangleCount * 3 * indexEncoding
        indexStream = New ContiguousMemoryStream(vertexIndexBytes)

        ' With no normals, normalEncoding and normalIndexStream keep the values they already had.
        If normalCount > 0 Then
            normalEncoding = ParseEnumValue(Me, normalCount)
            normalIndexBytes = triangleCount * 3 * normalEncoding
            normalIndexStream = New ContiguousMemoryStream(normalIndexBytes)
        End If
    End Sub

    ''' <summary>
    ''' Face streams hold one index per face vertex rather than three per triangle. The encoding is
    ''' chosen for the count plus 255, so it can be wider than CreateIndexStreams would pick for the
    ''' same count.
    ''' </summary>
    Private Sub CreateFaceStreams(ByVal faceVertexCount As Integer, ByVal vertexCount As Integer, ByVal normalCount As Integer)
        Dim normalIndexBytes As Integer

        indexEncoding = ParseEnumValue(Me, vertexCount + 255)
        Dim vertexIndexBytes As Integer = faceVertexCount * indexEncoding
        faceIndexStream = New ContiguousMemoryStream()

        If normalCount > 0 Then
            normalEncoding = ParseEnumValue(Me, normalCount + 255)
            normalIndexBytes = faceVertexCount * normalEncoding
            headerStream = New ContiguousMemoryStream(normalIndexBytes)
        End If
    End Sub

    ''' <summary>
    ''' This sets the same indexEncoding field that the triangle and face streams use. Calling it
    ''' afterwards changes the encoding that WriteSections records for them.
    ''' </summary>
    Private Sub bjd(ByVal itemCount As Integer, ByVal maxIndex As Integer)
        indexEncoding = ParseEnumValue(Me, maxIndex)
        Dim indexBytes As Integer = itemCount * 2 * indexEncoding
        ncCR38amg = New ContiguousMemoryStream()
    End Sub

    ''' <summary>
    ''' ReadSection expects the fields in exactly this order: a layout flag, the encodings, then
    ''' each block preceded by its Int32 length. Reordering either method breaks the other.
    ''' </summary>
    Friend Sub WriteSections(ByVal writer As StreamSectionWriter)
        ' Unlike the other methods here, this one proceeds only when the flag is set.
        If Not HiddenStrings.TextsAndFlags.GetFlag(1356) Then Return

        WriteInt32(writer, Oxiy38jv7N99uc6pvmAV(Me))

        If vSctYsjv5xA2PoToovVx(Me) Then
            WriteBoolean(writer, True)

            WriteByte(writer, indexEncoding)
            WriteByte(writer, normalEncoding)

            ' CInt throws an OverflowException for a stream longer than Integer.MaxValue bytes.
            WriteInt32(writer, CInt(GetStreamLength(vertexStream)))
            WriteStream(writer, vertexStream)

            WriteInt32(writer, CInt(GetStreamLength(normalStream)))
            WriteStream(writer, normalStream)

            ' The triangle count sits between the vertex data and the index blocks, and
            ' ReadSection restores it through SetTriangleCount.
            WriteInt32(writer, GetTriangleCount(Me))

            WriteInt32(writer, CInt(GetStreamLength(indexStream)))
            WriteStream(writer, indexStream)

            WriteInt32(writer, CInt(GetStreamLength(normalIndexStream)))
            WriteStream(writer, normalIndexStream)

            ' An empty face stream is written the same way as a missing one, as a -1 length.
            If faceIndexStream IsNot Nothing AndAlso GetStreamLength(faceIndexStream) <> 0L Then
                WriteInt32(writer, CInt(GetStreamLength(faceIndexStream)))
                WriteStream(writer, faceIndexStream)

                WriteInt32(writer, CInt(GetStreamLength(headerStream)))
                WriteStream(writer, headerStream)
            Else
                ' In this layout the single -1 stands in for both the face-index block and the
                ' headerStream block.
                WriteInt32(writer, -1)
            End If
        Else
            WriteBoolean(writer, False)

            WriteByte(writer, indexEncoding)

            WriteInt32(writer, CInt(GetStreamLength(vertexStream)))
            WriteStream(writer, vertexStream)

            WriteInt32(writer, GetTriangleCount(Me))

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

    Friend Sub ReadSection(ByVal reader As StreamSectionReader, ByVal version As p3EV0IwRdmMq1NTcND)
        Dim faceVertexIndexBytes, faceNormalIndexBytes As Integer
        Dim convertVertices As Boolean
        Dim normalBytes, storedCount, triangleNormalIndexBytes, triangleVertexIndexBytes, bytesPerVertex, vertexCount, vertexBytes As Integer
        Dim hasNormals As Boolean

        If HiddenStrings.TextsAndFlags.GetFlag(1360) Then Return

        ' Version48 data already uses 24-byte vertex records. Every other version is sized by
        ' T3rUSmsGy and converted after all blocks are read.
        If version = p3EV0IwRdmMq1NTcND.Version48 Then
            convertVertices = False
            bytesPerVertex = 24
        Else
            convertVertices = True
            bytesPerVertex = T3rUSmsGy
        End If

        hasNormals = ReadBooleanValue(reader)

        If hasNormals Then
            ' The byte is cast back to the encoding. That value later serves as the divisor that
            ' turns face-index bytes into an entry count.
            indexEncoding = CType(ReadByteValue(reader), Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch)
            normalEncoding = CType(ReadByteValue(reader), Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch)

            vertexBytes = ReadInt32Value(reader)
            vertexStream = ReadStreamBlock(reader, vertexBytes)

            ' The record count comes from bytes per record, so 240 bytes at 24 bytes each gives
            ' 10.
            vertexCount = CInt(Fix(RoundToNearest(vertexBytes / bytesPerVertex)))
            bjg(Me, vertexCount)

            normalBytes = ReadInt32Value(reader)
            normalStream = ReadStreamBlock(reader, normalBytes)

            storedCount = ReadInt32Value(reader)
            SetTriangleCount(Me, storedCount)

            triangleVertexIndexBytes = ReadInt32Value(reader)
            indexStream = ReadStreamBlock(reader, triangleVertexIndexBytes)

            triangleNormalIndexBytes = ReadInt32Value(reader)
            normalIndexStream = ReadStreamBlock(reader, triangleNormalIndexBytes)

            ' Only Version46 and Version48 carry face blocks. For any other version the face
            ' streams keep their existing values.
            If version = p3EV0IwRdmMq1NTcND.Version46 Or version = p3EV0IwRdmMq1NTcND.Version48 Then
                faceVertexIndexBytes = ReadInt32Value(reader)

                ' A -1 length means no face data follows, and no second length is read.
                If faceVertexIndexBytes = -1 Then
                    faceIndexStream = Nothing
                    headerStream = Nothing
                ElseIf faceVertexIndexBytes = 0 Then
                    faceNormalIndexBytes = ReadInt32Value(reader)
                    faceIndexStream = Nothing
                    headerStream = Nothing
                Else
                    ' The entry count is the byte length divided by the encoding, so 120 bytes at
                    ' an encoding value of 4 gives 30.
                    SetSkippedCount(Me, CInt(Fix(RoundToNearest(faceVertexIndexBytes / indexEncoding))))
                    faceIndexStream = ReadStreamBlock(reader, faceVertexIndexBytes)

                    faceNormalIndexBytes = ReadInt32Value(reader)
                    headerStream = ReadStreamBlock(reader, faceNormalIndexBytes)
                End If
            End If
        Else
            indexEncoding = CType(ReadByteValue(reader), Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch)

            vertexBytes = ReadInt32Value(reader)
            vertexStream = ReadStreamBlock(reader, vertexBytes)

            vertexCount = CInt(Fix(RoundToNearest(vertexBytes / bytesPerVertex)))
            bjg(Me, vertexCount)

            storedCount = ReadInt32Value(reader)
            SetTriangleCount(Me, storedCount)

            triangleVertexIndexBytes = ReadInt32Value(reader)
            indexStream = ReadStreamBlock(reader, triangleVertexIndexBytes)

            If version = p3EV0IwRdmMq1NTcND.Version46 Or version = p3EV0IwRdmMq1NTcND.Version48 Then
                faceVertexIndexBytes = ReadInt32Value(reader)

                ' Without normals, any length below 1, including the -1 that WriteSections emits,
                ' means no face data.
                If faceVertexIndexBytes >= 1 Then
                    SetSkippedCount(Me, CInt(Fix(RoundToNearest(faceVertexIndexBytes / indexEncoding))))
                    faceIndexStream = ReadStreamBlock(reader, faceVertexIndexBytes)
                Else
                    faceIndexStream = Nothing
                End If
            End If
        End If

        ' Conversion runs only after the whole section has been consumed. normalStream is passed
        ' even in the layout without normals, where this method leaves it unassigned.
        If convertVertices Then
            vertexStream = bjn(Me, vertexStream)
            normalStream = rvG0GmjvwTUmNBMHR45A(Me, normalStream)
        End If
    End Sub

End Class
End Namespace
