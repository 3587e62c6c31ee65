' Builds indexed render buffers from the serialized mesh streams held by StreamMeshWriter. Each
' triangle corner is read as a position plus a normal, and equal combinations are merged into one
' shared vertex index through a dictionary. BuildMeshArrays also reads a second group of face
' entries that extends the same dictionary, then writes Single arrays that are optionally
' transformed and offset by an observer position. BuildIndexedPositions runs the same merge over
' triangle corners only and writes one interleaved Double array. Both methods rewind the streams
' they use first, so they can be called in any order and repeatedly.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace Global.MeshExport
    Partial Friend NotInheritable Class StreamMeshWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        ''' <summary>
        ''' Deserializes a 3D geometry mesh from the memory streams holding its vertexes and triangles.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        <CLSCompliant(False)>
        Friend Sub BuildMeshArrays(ByVal io_Matrix4D As Double(), ByVal i_ObserverPosition As Vector3, ByRef o_Vertexes As Single(), ByRef o_Normals As Single(), ByRef o_VertexIndexes As UInteger(), ByRef o_MeshIndex As Integer())
            Dim lg_Index As Integer
            Dim lg_VertexPosition As Integer
            Dim lg_NormalPosition As Integer
            ' Starts at 0 by default and counts the distinct vertexes found so far. Both loops
            ' share it, so vertexes first met in the face pass get indexes after those from the
            ' triangle pass.
            Dim lg_VertexIndex As UInteger
            Dim lg_ReferenceVertexGeometry As Vertex3DWithNormal

            ' All six streams are rewound because the reads below depend on each stream's current
            ' position. Without this, a second call would continue from where an earlier call
            ' stopped.
            SetStreamPosition(indexStream, 0L)
            SetStreamPosition(normalIndexStream, 0L)
            SetStreamPosition(faceIndexStream, 0L)
            SetStreamPosition(headerStream, 0L)
            SetStreamPosition(vertexStream, 0L)
            SetStreamPosition(normalStream, 0L)

            ' Each key is a position and normal pair, and its value is that pair's shared output
            ' index. Corners that compare equal get the same index, so the vertex arrays hold each
            ' combination only once.
            Dim lg_VertexReferenceGeometryMapping As New Dictionary(Of Vertex3DWithNormal, UInteger)

            ' There are three corners per triangle. For example, 4 triangles give 12 entries, at
            ' indexes 0 to 11.
            o_VertexIndexes = New UInteger(GetTriangleCount() * 3 - 1) {}
            ' When NormalCount() is 0, the face loop below runs from 0 to -1 and never runs, so
            ' leaving o_MeshIndex as Nothing is never touched.
            If NormalCount() > 0 Then
                o_MeshIndex = New Integer(NormalCount() - 1) {}
            Else
                o_MeshIndex = Nothing
            End If

            ''''''''''''''''
            '''DESERIALIZES VERTEXES IN ORDER TO OBTAIN THEIR NEW INDEXES
            ''''''''''''''''
            For lg_Index = 0 To GetTriangleCount() * 3 - 1
                ' The index streams are read one after another, and each read moves them forward.
                ' The vertex and normal streams are instead seeked to the read index times 24, and
                ' three values are read from that offset.
                lg_VertexPosition = ReadValue(CType(indexStream, ContiguousMemoryStream), indexEncoding) * 24
                SeekStream(vertexStream, lg_VertexPosition, System.IO.SeekOrigin.Begin)
                lg_NormalPosition = ReadValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding) * 24
                SeekStream(normalStream, lg_NormalPosition, System.IO.SeekOrigin.Begin)

                'Deserializes vertex geometry info
                lg_ReferenceVertexGeometry = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

                Dim lg_MappedVertexIndex As UInteger = 0

                'Checks if the vertex is already added and gets its index
                If lg_VertexReferenceGeometryMapping.TryGetValue(lg_ReferenceVertexGeometry, lg_MappedVertexIndex) Then
                    'Stores mapped vertex index
                    o_VertexIndexes(lg_Index) = lg_MappedVertexIndex
                Else
                    'Stores mapped vertex index
                    o_VertexIndexes(lg_Index) = lg_VertexIndex
                    ' The merge works like this. If the corners read A, B, A, they get indexes 0,
                    ' 1, 0, and the next new vertex will get 2.
                    lg_VertexReferenceGeometryMapping.Add(lg_ReferenceVertexGeometry, lg_VertexIndex)

                    'Increases next vertex index
                    lg_VertexIndex += TavOxfucxjvlIYmdJAxA(1)
                End If
            Next

            ''''''''''''''''
            '''DESERIALIZES TRIANGLE INDEXES
            ''''''''''''''''
            Dim lg_StreamAlignment As MeshEncoding.ElementKind = ParseEnumValueFallback(GetSkippedCount() + NormalCount(), faceEncoding)
            ' Skips the first GetSkippedCount() entries, each lg_StreamAlignment bytes wide, so reading
            ' starts at the face entries. The width was chosen from the combined count of both
            ' groups.
            SetStreamPosition(faceIndexStream, GetSkippedCount() * lg_StreamAlignment)
            SetStreamPosition(headerStream, GetSkippedCount() * lg_StreamAlignment)

            ' Each face entry pairs a position index from faceIndexStream with a normal index read
            ' at the same slot of headerStream. Both streams were positioned past the skipped
            ' entries just above.
            For lg_Index = 0 To NormalCount() - 1
                lg_VertexPosition = ReadValue(CType(faceIndexStream, ContiguousMemoryStream), indexEncoding) * 24
                lg_NormalPosition = ReadValue(CType(headerStream, ContiguousMemoryStream), normalEncoding) * 24

                ' Only a non-negative offset points into vertexStream. A negative value is stored
                ' straight into o_MeshIndex from the offset divided by 24, and the dictionary is
                ' left unchanged.
                If lg_VertexPosition >= 0 Then
                    SeekStream(vertexStream, lg_VertexPosition, System.IO.SeekOrigin.Begin)
                    SeekStream(normalStream, lg_NormalPosition, System.IO.SeekOrigin.Begin)

                    'Deserializes vertex geometry info
                    lg_ReferenceVertexGeometry = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

                    Dim lg_MappedVertexIndex As UInteger = 0

                    'Checks if the vertex is already added and gets its index
                    If lg_VertexReferenceGeometryMapping.TryGetValue(lg_ReferenceVertexGeometry, lg_MappedVertexIndex) Then
                        ' This uses the same dictionary as the triangle pass. A face whose
                        ' position and normal already occur in a triangle reuses that triangle's
                        ' vertex index, so both outputs refer to one shared vertex array.
                        o_MeshIndex(lg_Index) = BZIVM8ucHf5NDnUBj1Ng(lg_MappedVertexIndex)
                    Else
                        o_MeshIndex(lg_Index) = BZIVM8ucHf5NDnUBj1Ng(lg_VertexIndex)
                        lg_VertexReferenceGeometryMapping.Add(lg_ReferenceVertexGeometry, lg_VertexIndex)

                        'Increases next vertex index
                        lg_VertexIndex += TavOxfucxjvlIYmdJAxA(1)
                    End If
                Else
                    'Backup triangle face index
                    o_MeshIndex(lg_Index) = odD4d6ucMQrOaK2aF5tI(lg_VertexPosition / 24)
                End If
            Next

            ' The size comes from the dictionary after both passes, so vertexes added only by face
            ' entries also get slots. Vertex k fills slots 3k to 3k+2.
            o_Vertexes = New Single(CountVertexNormalUIntMap(lg_VertexReferenceGeometryMapping) * 3 - 1) {}
            o_Normals = New Single(CountVertexNormalUIntMap(lg_VertexReferenceGeometryMapping) * 3 - 1) {}

            Dim lg_ObserverX As Double = 0
            Dim lg_ObserverY As Double = 0
            Dim lg_ObserverZ As Double = 0
            ' With no observer, the offsets stay 0 and coordinates are written as they are. The
            ' subtraction is done in Double before the conversion to Single.
            If i_ObserverPosition IsNot Nothing Then
                lg_ObserverX = GetX(i_ObserverPosition)
                lg_ObserverY = GetY(i_ObserverPosition)
                lg_ObserverZ = GetZ(i_ObserverPosition)
            End If

            ' lg_Index is reused here as the write offset into o_Vertexes and o_Normals.
            lg_Index = 0

            ' When the matrix is Nothing or CheckIdentityMatrix holds, coordinates are copied
            ' without any transformation.
            If io_Matrix4D Is Nothing OrElse CheckIdentityMatrix(io_Matrix4D) Then
                ' Slot k must hold the vertex that was given index k. This relies on Keys being
                ' enumerated in the order entries were added, which holds here because the
                ' dictionary only ever gains entries.
                For Each lg_ReferenceVertex As Vertex3DWithNormal In lg_VertexReferenceGeometryMapping.Keys
                    'Stores vertex (XYZ)
                    o_Vertexes(lg_Index) = ConvertDoubleToSingle(lg_ReferenceVertex.X - lg_ObserverX)
                    o_Vertexes(lg_Index + 1) = ConvertDoubleToSingle(lg_ReferenceVertex.Y - lg_ObserverY)
                    o_Vertexes(lg_Index + 2) = ConvertDoubleToSingle(lg_ReferenceVertex.Z - lg_ObserverZ)

                    'Stores the normal direction
                    o_Normals(lg_Index) = ConvertDoubleToSingle(lg_ReferenceVertex.Xn)
                    o_Normals(lg_Index + 1) = ConvertDoubleToSingle(lg_ReferenceVertex.Yn)
                    o_Normals(lg_Index + 2) = ConvertDoubleToSingle(lg_ReferenceVertex.Zn)

                    lg_Index += 3
                Next
            Else
                Dim lg_TransformationMatrix4 As New Matrix4(io_Matrix4D)
                ' Normals go through a separate matrix from GetRotation instead of the full
                ' transform, while positions take the full matrix. The observer offset is applied
                ' to positions only and after the transform.
                Dim lg_NormalMatrix4 As Matrix4 = CType(GetRotation(lg_TransformationMatrix4), Matrix4)

                For Each lg_ReferenceVertex As Vertex3DWithNormal In lg_VertexReferenceGeometryMapping.Keys
                    Dim lg_Vertex As New Vector3(lg_ReferenceVertex.X, lg_ReferenceVertex.Y, lg_ReferenceVertex.Z)
                    Dim lg_Normal As New Vector3(lg_ReferenceVertex.Xn, lg_ReferenceVertex.Yn, lg_ReferenceVertex.Zn)

                    'Applies a transformation (Translation, Rotation, Scale)
                    lg_Vertex = CType(TransformVector(lg_Vertex, lg_TransformationMatrix4), Vector3)
                    ' The transformed normal is written without being renormalized.
                    lg_Normal = CType(TransformVector(lg_Normal, lg_NormalMatrix4), Vector3)

                    'Stores vertex (XYZ)
                    o_Vertexes(lg_Index) = ConvertDoubleToSingle(GetX(lg_Vertex) - lg_ObserverX)
                    o_Vertexes(lg_Index + 1) = ConvertDoubleToSingle(GetY(lg_Vertex) - lg_ObserverY)
                    o_Vertexes(lg_Index + 2) = ConvertDoubleToSingle(GetZ(lg_Vertex) - lg_ObserverZ)

                    'Stores the normal direction
                    o_Normals(lg_Index) = ConvertDoubleToSingle(GetX(lg_Normal))
                    o_Normals(lg_Index + 1) = ConvertDoubleToSingle(GetY(lg_Normal))
                    o_Normals(lg_Index + 2) = ConvertDoubleToSingle(GetZ(lg_Normal))

                    lg_Index += 3
                Next
            End If
        End Sub

        ''' <summary>
        ''' Deserializes the mesh vertexes with their normals, interleaved, and the vertex index of each triangle corner.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub BuildIndexedPositions(ByRef o_Vertexes As Double(), ByRef o_VertexIndexes As Integer())
            Dim lg_Index As Integer
            Dim lg_VertexPosition As Integer
            Dim lg_NormalPosition As Integer
            Dim lg_VertexCount As Integer
            Dim lg_ReferenceVertexGeometry As Vertex3DWithNormal

            ' Only the four streams this method reads are rewound. faceIndexStream and
            ' headerStream are not used here, so face entries never add vertexes in this method.
            SetStreamPosition(indexStream, 0L)
            SetStreamPosition(normalIndexStream, 0L)
            SetStreamPosition(vertexStream, 0L)
            SetStreamPosition(normalStream, 0L)

            ' This uses Integer indexes instead of the UInteger ones in BuildMeshArrays, but the
            ' merge rule is the same: equal position and normal pairs share one index.
            Dim lg_VertexReferenceGeometryMapping As New Dictionary(Of Vertex3DWithNormal, Integer)

            o_VertexIndexes = New Integer(GetTriangleCount() * 3 - 1) {}

            ''''''''''''''''
            '''DESERIALIZES VERTEXES IN ORDER TO OBTAIN THEIR NEW INDEXES
            ''''''''''''''''
            For lg_Index = 0 To GetTriangleCount() * 3 - 1
                lg_VertexPosition = ReadValue(CType(indexStream, ContiguousMemoryStream), indexEncoding) * 24
                SeekStream(vertexStream, lg_VertexPosition, System.IO.SeekOrigin.Begin)
                lg_NormalPosition = ReadValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding) * 24
                SeekStream(normalStream, lg_NormalPosition, System.IO.SeekOrigin.Begin)

                'Deserializes vertex geometry info
                lg_ReferenceVertexGeometry = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))

                Dim lg_MappedVertexIndex As Integer = 0

                'Checks if the vertex is already added and gets its index
                If lg_VertexReferenceGeometryMapping.TryGetValue(lg_ReferenceVertexGeometry, lg_MappedVertexIndex) Then
                    'Stores mapped vertex index
                    o_VertexIndexes(lg_Index) = lg_MappedVertexIndex
                Else
                    'Stores mapped vertex index
                    o_VertexIndexes(lg_Index) = lg_VertexCount
                    ' The new vertex takes the current count as its index, so indexes are dense
                    ' from 0 and match the order in which Keys is enumerated below.
                    lg_VertexReferenceGeometryMapping.Add(lg_ReferenceVertexGeometry, lg_VertexCount)

                    'Increases next vertex index
                    lg_VertexCount += 1
                End If
            Next

            ' Each vertex takes six doubles: position, then normal. For example, 3 distinct
            ' vertexes make 18 entries, with vertex k starting at 6k. Unlike BuildMeshArrays,
            ' values stay in Double with no transform or observer offset.
            o_Vertexes = New Double(CountVertexWithNormalMap(lg_VertexReferenceGeometryMapping) * 6 - 1) {}

            lg_Index = 0

            For Each lg_ReferenceVertex As Vertex3DWithNormal In lg_VertexReferenceGeometryMapping.Keys
                'Stores vertex (XYZ)
                o_Vertexes(lg_Index) = lg_ReferenceVertex.X
                o_Vertexes(lg_Index + 1) = lg_ReferenceVertex.Y
                o_Vertexes(lg_Index + 2) = lg_ReferenceVertex.Z

                'Stores the normal direction
                o_Vertexes(lg_Index + 3) = lg_ReferenceVertex.Xn
                o_Vertexes(lg_Index + 4) = lg_ReferenceVertex.Yn
                o_Vertexes(lg_Index + 5) = lg_ReferenceVertex.Zn

                lg_Index += 6
            Next
        End Sub
    End Class
End Namespace
