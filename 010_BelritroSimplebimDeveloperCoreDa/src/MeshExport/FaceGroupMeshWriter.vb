' Splits an interleaved position-and-normal mesh into separate index, vertex, normal and face
' streams, and reads its triangles back. WriteIndexedMixedWithNormals removes duplicate positions
' and normals independently. It then remaps each triangle corner and each face-index entry to the
' new compact indices and writes every stream. ReadTriangles rewinds the index and vertex streams
' and rebuilds triangles by seeking into the vertex data, so it only gives meaningful results
' after the write has filled those shared stream fields using the same indexEncoding.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO

Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport

    Partial Friend NotInheritable Class FaceGroupMeshWriter
        Inherits BoundingBoxGeometry.AbstractVerticiesAndFacesGroup

        Private vertexStream As Object
        Private normalStream As Object
        Private indexStream As Object
        Private normalIndexStream As Object
        Private faceIndexStream As Object
        Private headerStream As Object
        ''' <summary>
        ''' Encoding handed to WriteValue and ReadValue for position indices, and also for the
        ''' face-index and header streams; ReadTriangles must read with the same encoding the writer
        ''' used.
        ''' </summary>
        Private indexEncoding As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
        ''' <summary>
        ''' Encoding used only for the per-corner normal indices written to normalIndexStream.
        ''' </summary>
        Private normalEncoding As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
        Private Const T3rUSmsGy As Integer = 12

        ''' <summary>
        ''' vertexArray holds six doubles per vertex (position X, Y, Z then normal X, Y, Z), so
        ''' vertexCount vertices span vertexCount * 6 entries, and extraVertexArray uses the same
        ''' layout; indexArray holds three original vertex numbers per triangle.
        ''' </summary>
        Friend Overrides Sub WriteIndexedMixedWithNormals(ByVal vertexArray As Double(), ByVal indexArray As Integer(), ByVal faceIndexArray As Integer(), ByVal extraVertexArray As Double(), ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal faceIndexCount As Integer, ByVal extraVertexCount As Integer)

            Dim vertex3D As Vertex3D
            Dim vertex2D As VertexNormal3D
            Dim positionX As Double
            Dim positionY As Double
            Dim positionZ As Double
            Dim normalX As Double
            Dim normalY As Double
            Dim normalZ As Double
            Dim faceIndex As Integer
            Dim pos As Integer

            Dim uniqueVertexCount As Integer = 0
            Dim normalcount As Integer = 0

            SetTriangleCount(Me, triangleCount)
            SetSkippedCount(Me, faceIndexCount)

            ' The *Vz3D tables remove duplicate positions and the plain tables remove duplicate
            ' normals; each set maps a value to its compact index and an original vertex number to
            ' that compact index, with equality decided by Vertex3D and VertexNormal3D as
            ' dictionary keys.
            Dim vertexLookupVz3D As New Dictionary(Of Vertex3D, Integer)
            Dim indexLookupVz3D As New Dictionary(Of Integer, Integer)
            Dim extraIndexLookupVz3D As New Dictionary(Of Integer, Integer)
            Dim vertices As New List(Of Vertex3D)
            Dim vertexLookup As New Dictionary(Of VertexNormal3D, Integer)
            Dim indexLookup As New Dictionary(Of Integer, Integer)
            Dim extraIndexLookup As New Dictionary(Of Integer, Integer)
            Dim normals As New List(Of VertexNormal3D)

            ' Example: if vertices 0 and 2 share a position and vertex 1 differs, indexLookupVz3D
            ' becomes {0:0, 1:1, 2:0} and vertices holds two entries, while normals are collapsed
            ' separately. pos \ 6 turns the offset back into the original vertex number, which is
            ' unique within a pass, so Add never meets a duplicate key.
            For pos = 0 To vertexCount * 6 - 1 Step 6

                positionX = vertexArray(pos)
                positionY = vertexArray(pos + 1)
                positionZ = vertexArray(pos + 2)

                vertex3D = New Vertex3D(positionX, positionY, positionZ)

                If vertexLookupVz3D.ContainsKey(vertex3D) Then

                    indexLookupVz3D.Add(pos \ 6, vertexLookupVz3D(vertex3D))

                Else

                    vertexLookupVz3D.Add(vertex3D, uniqueVertexCount)
                    indexLookupVz3D.Add(pos \ 6, uniqueVertexCount)
                    vertices.Add(vertex3D)
                    uniqueVertexCount += 1

                End If

                normalX = vertexArray(pos + 3)
                normalY = vertexArray(pos + 4)
                normalZ = vertexArray(pos + 5)

                vertex2D = New VertexNormal3D(normalX, normalY, normalZ)

                If vertexLookup.ContainsKey(vertex2D) Then

                    indexLookup.Add(pos \ 6, vertexLookup(vertex2D))

                Else

                    vertexLookup.Add(vertex2D, normalcount)
                    indexLookup.Add(pos \ 6, normalcount)
                    normals.Add(vertex2D)
                    normalcount += 1

                End If

            Next

            ' Extra vertices feed the same unique position and normal lists, so their compact
            ' indices continue after the main ones, but their original numbers restart at 0 and go
            ' into the separate extra* lookup tables.
            If extraVertexCount > 0 Then

                For pos = 0 To extraVertexCount * 6 - 1 Step 6

                    positionX = extraVertexArray(pos)
                    positionY = extraVertexArray(pos + 1)
                    positionZ = extraVertexArray(pos + 2)

                    vertex3D = New Vertex3D(positionX, positionY, positionZ)

                    If vertexLookupVz3D.ContainsKey(vertex3D) Then

                        extraIndexLookupVz3D.Add(pos \ 6, vertexLookupVz3D(vertex3D))

                    Else

                        vertexLookupVz3D.Add(vertex3D, uniqueVertexCount)
                        extraIndexLookupVz3D.Add(pos \ 6, uniqueVertexCount)
                        vertices.Add(vertex3D)
                        uniqueVertexCount += 1

                    End If

                    normalX = extraVertexArray(pos + 3)
                    normalY = extraVertexArray(pos + 4)
                    normalZ = extraVertexArray(pos + 5)

                    vertex2D = New VertexNormal3D(normalX, normalY, normalZ)

                    If vertexLookup.ContainsKey(vertex2D) Then

                        extraIndexLookup.Add(pos \ 6, vertexLookup(vertex2D))

                    Else

                        vertexLookup.Add(vertex2D, normalcount)
                        extraIndexLookup.Add(pos \ 6, normalcount)
                        normals.Add(vertex2D)
                        normalcount += 1

                    End If

                Next

            End If

            ' These calls receive the final unique counts, so they must run after both passes and
            ' before anything is written to the streams.
            yqtInqjuved9IK6s0KsX(Me, triangleCount, vertices.Count, normals.Count)
            bjg(Me, vertices.Count)
            G3boJsjv2chaUUeO8yQJ(Me, normals.Count)
            rKhBMCjvLcs5LMmU6h3s(Me, GetFaceIndiciesCount(Me), vertices.Count, normals.Count)
            W71PJnjvqFyKwbAelJTO(Me, GetVertexCount(Me), GetNormalCount(Me))

            ' Each corner is written twice, once as its compact position index to indexStream and
            ' once as its compact normal index to normalIndexStream; an entry in indexArray
            ' outside 0 to vertexCount - 1 has no key in the lookups and throws
            ' KeyNotFoundException.
            For pos = 0 To triangleCount * 3 - 1 Step 3

                WriteValue(Me, indexStream, indexEncoding, indexLookupVz3D(indexArray(pos)))
                WriteValue(Me, indexStream, indexEncoding, indexLookupVz3D(indexArray(pos + 1)))
                WriteValue(Me, indexStream, indexEncoding, indexLookupVz3D(indexArray(pos + 2)))

                WriteValue(Me, normalIndexStream, normalEncoding, indexLookup(indexArray(pos)))
                WriteValue(Me, normalIndexStream, normalEncoding, indexLookup(indexArray(pos + 1)))
                WriteValue(Me, normalIndexStream, normalEncoding, indexLookup(indexArray(pos + 2)))

            Next

            ' Positions are written in compact-index order, so the Nth triple in vertexStream
            ' belongs to compact index N, which the seek arithmetic in ReadTriangles relies on.
            For Each vertex3D In vertices

                WriteDouble2(vertexStream, vertex3D.X)
                WriteDouble2(vertexStream, vertex3D.Y)
                WriteDouble2(vertexStream, vertex3D.Z)

            Next

            ' Every unique normal writes exactly three values, and an invalid one is replaced by
            ' (1, 0, 0) rather than dropped, so the normal indices already written stay aligned
            ' with their records.
            For Each vertex2D In normals

                If IsValidNormal(vertex2D.Xn, vertex2D.Yn, vertex2D.Zn) Then

                    WriteDouble2(normalStream, vertex2D.Xn)
                    WriteDouble2(normalStream, vertex2D.Yn)
                    WriteDouble2(normalStream, vertex2D.Zn)

                Else

                    WriteDouble2(normalStream, 1.0R)
                    WriteDouble2(normalStream, 0.0R)
                    WriteDouble2(normalStream, 0.0R)

                End If

            Next

            ' Non-negative face indices are remapped, and negative values pass unchanged to both
            ' streams. When any extra vertices were supplied, every non-negative entry is resolved
            ' against the extra tables instead of the main ones. The loop bound comes from
            ' GetFaceIndiciesCount, not from the faceIndexCount argument.
            For pos = 0 To GetFaceIndiciesCount(Me) - 1

                faceIndex = faceIndexArray(pos)

                If faceIndex >= 0 Then

                    If extraVertexCount <> 0 Then

                        WriteValue(Me, faceIndexStream, indexEncoding, extraIndexLookupVz3D(faceIndexArray(pos)))
                        WriteValue(Me, headerStream, indexEncoding, extraIndexLookup(faceIndexArray(pos)))

                    Else

                        WriteValue(Me, faceIndexStream, indexEncoding, indexLookupVz3D(faceIndexArray(pos)))
                        WriteValue(Me, headerStream, indexEncoding, indexLookup(faceIndexArray(pos)))

                    End If

                Else

                    WriteValue(Me, faceIndexStream, indexEncoding, faceIndex)
                    WriteValue(Me, headerStream, indexEncoding, faceIndex)

                End If

            Next

            vertexLookupVz3D = Nothing
            indexLookupVz3D = Nothing
            vertices = Nothing
            vertexLookup = Nothing
            indexLookup = Nothing
            normals = Nothing

        End Sub

        ''' <summary>
        ''' Rejects a normal that has any component outside -1 to 1, that is the zero vector, or
        ''' that has a NaN component; the NaN test has to be separate because every comparison with
        ''' NaN is False, so a NaN component slips through the range checks.
        ''' </summary>
        Private Function IsValidNormal(ByVal normalX As Double, ByVal normalY As Double, ByVal normalZ As Double) As Boolean

            If normalX > 1.0R OrElse normalX < -1.0R Then
                Return False
            End If

            If normalY > 1.0R OrElse normalY < -1.0R Then
                Return False
            End If

            If normalZ > 1.0R OrElse normalZ < -1.0R Then
                Return False
            End If

            If normalX = 0.0R AndAlso normalY = 0.0R AndAlso normalZ = 0.0R Then
                Return False
            End If

            If IsNotANumber(normalX) OrElse IsNotANumber(normalY) OrElse IsNotANumber(normalZ) Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Rebuilds one Triangle3D per stored triangle from the position indices and the vertex
        ''' data; normals are not read.
        ''' </summary>
        Friend Overrides Function ReadTriangles() As Triangle3DCollection

            Dim baseVertex As Vertex3D
            Dim secondVertex As Vertex3D
            Dim thirdVertex As Vertex3D
            Dim indexRecall As New Triangle3DCollection(GetTriangleCount(Me))
            Dim tempVertex3D As Triangle3D
            Dim offset As Integer

            ' Both streams are rewound so that reading starts at the first triangle's indices and
            ' seek offsets count from the start of the vertex data.
            SetStreamPosition(indexStream, 0L)
            SetStreamPosition(vertexStream, 0L)

            For i As Integer = 1 To GetTriangleCount(Me)

                ' The stride of 24 treats each vertex record as three 8-byte doubles, so compact
                ' index 5 seeks to byte 120. The index stream is read sequentially while the
                ' vertex stream jumps, so the three reads in each pass take one triangle's corners
                ' in order.
                offset = ReadValue(Me, indexStream, indexEncoding) * 24
                SeekStream(vertexStream, offset, SeekOrigin.Begin)
                baseVertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))

                offset = ReadValue(Me, indexStream, indexEncoding) * 24
                SeekStream(vertexStream, offset, SeekOrigin.Begin)
                secondVertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))

                offset = ReadValue(Me, indexStream, indexEncoding) * 24
                SeekStream(vertexStream, offset, SeekOrigin.Begin)
                thirdVertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))

                tempVertex3D = New Triangle3D(baseVertex, secondVertex, thirdVertex)
                indexRecall.Add(tempVertex3D)

            Next

            Return indexRecall

        End Function

    End Class

End Namespace
