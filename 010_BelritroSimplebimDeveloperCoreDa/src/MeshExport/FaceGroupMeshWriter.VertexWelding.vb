' Welds the corners of a face group into one indexed vertex table. Each corner's position, and in
' two routines its normal, is read through index streams, and corners that compare equal are
' collapsed into one entry. Each routine rewinds the streams it uses. It then walks the triangle
' corner indices followed by the face indices, or only the face indices, and looks each corner up
' in a dictionary that maps it to the slot it first received. New corners are appended to
' vertexData in the order they are first seen, so a face corner that matches a triangle corner
' reuses that triangle's index. Nothing is resized, so the caller's arrays must hold the worst
' case in which no corners are shared.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport

Partial Friend NotInheritable Class FaceGroupMeshWriter
    Inherits BoundingBoxGeometry.AbstractVerticiesAndFacesGroup


#Region " Shared vertices - triangles and faces "

    ''' <summary>
    ''' Welds on position plus normal, writing six doubles per unique corner. triangleIndices gets
    ''' three entries per triangle and faceIndices one per face index value, both numbered from one
    ''' shared counter.
    ''' </summary>
    Private Sub BeaNa2eEn(ByRef vertexCount As Integer, _
                          vertexData() As Double, _
                          triangleIndices() As Integer, _
                          faceIndices() As Integer)

        '1. Rewind index, vertex and normal streams
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        ' The key is the full corner, so two corners at the same point with different normals get
        ' separate slots. The value is the output index that was first assigned.
        Dim uniqueVertices As Dictionary(Of Vertex3DWithNormal, Integer) = New Dictionary(Of Vertex3DWithNormal, Integer)()
        Dim nextIndex As Integer = 0
        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim vertex As Vertex3DWithNormal

        '2. Build triangle indices and vertex data
        For i As Integer = 0 To GetTriangleCount(Me) * 3 - 1

            ' The raw index is scaled by 24 bytes, one record of three values. The stream is
            ' repositioned for every corner because consecutive corners may point anywhere in the
            ' table.
            vertexOffset = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
            normalOffset = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

            ' Argument order matters: the first three reads advance vertexStream and the last
            ' three advance normalStream.
            vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), _
                                            ReadDouble2(vertexStream), _
                                            ReadDouble2(vertexStream), _
                                            ReadDouble2(normalStream), _
                                            ReadDouble2(normalStream), _
                                            ReadDouble2(normalStream))

            '2a. Reuse an existing vertex
            Dim existingIndex As Integer = 0
            ' Example: two triangles sharing an edge give six corners. If corners 3 and 4 equal
            ' corners 2 and 1, triangleIndices becomes 0,1,2,2,1,3 and only four records are
            ' written.
            If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                triangleIndices(i) = existingIndex
            Else
                '2b. Add a new vertex
                Dim dataPtr As Integer = nextIndex * 6
                ' Record n occupies vertexData(n*6) through vertexData(n*6+5), position first and
                ' then normal.
                vertexData(dataPtr) = vertex.X
                vertexData(dataPtr + 1) = vertex.Y
                vertexData(dataPtr + 2) = vertex.Z
                vertexData(dataPtr + 3) = vertex.Xn
                vertexData(dataPtr + 4) = vertex.Yn
                vertexData(dataPtr + 5) = vertex.Zn
                triangleIndices(i) = nextIndex
                uniqueVertices.Add(vertex, nextIndex)
                nextIndex += 1
            End If

        Next

        '3. Build face indices, a negative offset is kept as a marker
        For i As Integer = 0 To GetFaceIndiciesCount(Me) - 1

            ' Both face streams are read on every pass, even for a marker, so faceIndexStream and
            ' headerStream stay in step.
            vertexOffset = ReadValue(Me, faceIndexStream, indexEncoding) * 24
            normalOffset = ReadValue(Me, headerStream, normalEncoding) * 24

            If vertexOffset >= 0 Then

                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), _
                                                ReadDouble2(vertexStream), _
                                                ReadDouble2(vertexStream), _
                                                ReadDouble2(normalStream), _
                                                ReadDouble2(normalStream), _
                                                ReadDouble2(normalStream))

                Dim existingIndex As Integer = 0
                If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    faceIndices(i) = existingIndex
                Else
                    Dim dataPtr As Integer = nextIndex * 6
                    vertexData(dataPtr) = vertex.X
                    vertexData(dataPtr + 1) = vertex.Y
                    vertexData(dataPtr + 2) = vertex.Z
                    vertexData(dataPtr + 3) = vertex.Xn
                    vertexData(dataPtr + 4) = vertex.Yn
                    vertexData(dataPtr + 5) = vertex.Zn
                    faceIndices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                End If

            Else

                ' Undoes the scaling. A raw value of -1 gives an offset of -24, and -24/24 rounds
                ' back to -1, so markers stay negative and never collide with the non-negative
                ' vertex indices.
                faceIndices(i) = CInt(RoundToNearest(vertexOffset / 24))

            End If

        Next

        ' The count is taken only after both passes, so it covers corners added by either loop.
        vertexCount = CountVertexWithNormalMap(uniqueVertices)

    End Sub

    ''' <summary>
    ''' Runs the same two passes as BeaNa2eEn but welds on position alone, writing three doubles per
    ''' unique corner. Normal values never reach the output.
    ''' </summary>
    Private Sub kgZ7V5S8e(ByRef vertexCount As Integer, _
                          vertexData() As Double, _
                          triangleIndices() As Integer, _
                          faceIndices() As Integer)

        '1. Rewind index, vertex and normal streams
        SetStreamPosition(indexStream, 0L)
        SetStreamPosition(normalIndexStream, 0L)
        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        ' The key is position only, so corners at one point with different normals collapse into
        ' one slot.
        Dim uniqueVertices As Dictionary(Of Vertex3D, Integer) = New Dictionary(Of Vertex3D, Integer)()
        Dim nextIndex As Integer = 0
        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim vertex As Vertex3D

        '2. Build triangle indices and vertex data
        For i As Integer = 0 To GetTriangleCount(Me) * 3 - 1

            vertexOffset = ReadValue(Me, indexStream, indexEncoding) * 24
            SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
            ' The normal index is still consumed so normalIndexStream advances in step with
            ' indexStream, even though normalStream is never read here.
            normalOffset = ReadValue(Me, normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

            vertex = New Vertex3D(ReadDouble2(vertexStream), _
                                  ReadDouble2(vertexStream), _
                                  ReadDouble2(vertexStream))

            '2a. Reuse an existing vertex
            Dim existingIndex As Integer = 0
            If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                triangleIndices(i) = existingIndex
            Else
                '2b. Add a new vertex
                Dim dataPtr As Integer = nextIndex * 3
                ' Record n occupies vertexData(n*3) through vertexData(n*3+2).
                vertexData(dataPtr) = vertex.X
                vertexData(dataPtr + 1) = vertex.Y
                vertexData(dataPtr + 2) = vertex.Z
                triangleIndices(i) = nextIndex
                uniqueVertices.Add(vertex, nextIndex)
                nextIndex += 1
            End If

        Next

        '3. Build face indices, a negative offset is kept as a marker
        For i As Integer = 0 To GetFaceIndiciesCount(Me) - 1

            vertexOffset = ReadValue(Me, faceIndexStream, indexEncoding) * 24
            normalOffset = ReadValue(Me, headerStream, normalEncoding) * 24

            ' Negative values skip the lookup and are stored as markers, as in the first pass of
            ' BeaNa2eEn.
            If vertexOffset >= 0 Then

                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3D(ReadDouble2(vertexStream), _
                                      ReadDouble2(vertexStream), _
                                      ReadDouble2(vertexStream))

                Dim existingIndex As Integer = 0
                If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    faceIndices(i) = existingIndex
                Else
                    Dim dataPtr As Integer = nextIndex * 3
                    vertexData(dataPtr) = vertex.X
                    vertexData(dataPtr + 1) = vertex.Y
                    vertexData(dataPtr + 2) = vertex.Z
                    faceIndices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                End If

            Else

                faceIndices(i) = CInt(RoundToNearest(vertexOffset / 24))

            End If

        Next

        ' The counting helper matches the dictionary's position-only key type.
        vertexCount = CountVertexIndexMap(uniqueVertices)

    End Sub

    ''' <summary>
    ''' Face-only variant of BeaNa2eEn. The triangle index streams are neither rewound nor read, so
    ''' numbering starts at 0 with the first face corner and faceIndices is the only index output.
    ''' </summary>
    Private Sub I0SilwpX1(ByRef vertexCount As Integer, _
                          vertexData() As Double, _
                          faceIndices() As Integer)

        '1. Rewind face index, vertex and normal streams
        SetStreamPosition(faceIndexStream, 0L)
        SetStreamPosition(headerStream, 0L)
        SetStreamPosition(vertexStream, 0L)
        SetStreamPosition(normalStream, 0L)

        Dim uniqueVertices As Dictionary(Of Vertex3DWithNormal, Integer) = New Dictionary(Of Vertex3DWithNormal, Integer)()
        Dim nextIndex As Integer = 0
        Dim vertexOffset As Integer
        Dim normalOffset As Integer
        Dim vertex As Vertex3DWithNormal

        '2. Build face indices, a negative offset is kept as a marker
        For i As Integer = 0 To GetFaceIndiciesCount(Me) - 1

            vertexOffset = ReadValue(Me, faceIndexStream, indexEncoding) * 24
            ' The header stream supplies the normal index paired with each face index value.
            normalOffset = ReadValue(Me, headerStream, normalEncoding) * 24

            If vertexOffset >= 0 Then

                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), _
                                                ReadDouble2(vertexStream), _
                                                ReadDouble2(vertexStream), _
                                                ReadDouble2(normalStream), _
                                                ReadDouble2(normalStream), _
                                                ReadDouble2(normalStream))

                Dim existingIndex As Integer = 0
                If uniqueVertices.TryGetValue(vertex, existingIndex) Then
                    faceIndices(i) = existingIndex
                Else
                    Dim dataPtr As Integer = nextIndex * 6
                    vertexData(dataPtr) = vertex.X
                    vertexData(dataPtr + 1) = vertex.Y
                    vertexData(dataPtr + 2) = vertex.Z
                    vertexData(dataPtr + 3) = vertex.Xn
                    vertexData(dataPtr + 4) = vertex.Yn
                    vertexData(dataPtr + 5) = vertex.Zn
                    faceIndices(i) = nextIndex
                    uniqueVertices.Add(vertex, nextIndex)
                    nextIndex += 1
                End If

            Else

                ' The same rounding as in the other routines returns the raw negative value
                ' unchanged.
                faceIndices(i) = CInt(RoundToNearest(vertexOffset / 24))

            End If

        Next

        vertexCount = CountVertexWithNormalMap(uniqueVertices)

    End Sub

#End Region

End Class

End Namespace
