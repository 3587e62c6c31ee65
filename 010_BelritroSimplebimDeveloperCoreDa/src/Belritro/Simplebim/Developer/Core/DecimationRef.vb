' Rebuilds indexed triangle geometry from the object's internal streams, merging repeated vertices
' so that each distinct one gets a single index. Each method first rewinds the shared streams. It
' then walks GetTriangleCount() * 3 corner entries. For each corner, a value decoded from an index
' stream is multiplied by 24, the size of three doubles, to give the byte offset of a point in
' vertexStream. A Dictionary maps each point already seen to its assigned index. The two ReUse
' variants then walk GetSkippedCount() further entries into vertexNormalReUseIndex, continuing the
' same numbering, and they differ in whether normals belong to the key and in who allocates the
' arrays.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.Runtime.CompilerServices
Namespace Global.Belritro.Simplebim.Developer.Core

    Namespace DataCube

        Namespace ReferenceGeometry

            Friend NotInheritable Partial Class DecimationRef
                Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

                ''' <summary>
                ''' Builds a position-only mesh and allocates both outputs here: triangleIndex gets
                ''' one entry per triangle corner and vertexCoordinates gets X, Y, Z for each
                ''' distinct point. With zero triangles both arrays come back empty, because ReDim
                ''' to -1 yields a zero-length array. For example, if the corners decode to 0, 1, 0
                ''' and the two points differ, triangleIndex becomes 0, 1, 0 and vertexCoordinates
                ''' holds six values.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Sub ExtractGeomNoNormalCollection(ByRef vertexCoordinates() As Double, ByRef triangleIndex() As Integer)

                    Dim streamFaceIndex As Integer
                    Dim vertexOffset As Integer
                    Dim faceIndex As Integer
                    Dim v1 As Vertex3D
                    Dim distinctCoordinates As Dictionary(Of Vertex3D, Integer)
                    Dim lastTriangleIndex As Integer

                    'Reset the Stream
                    indexStream.Position = 0
                    ' Rewinding makes every call read from the start of the data instead of where
                    ' an earlier read stopped.
                    vertexStream.Position = 0

                    ' Keyed by Vertex3D, so two stream entries that compare equal share one index
                    ' even when they sit at different offsets.
                    distinctCoordinates = New Dictionary(Of Vertex3D, Integer)

                    ReDim triangleIndex(GetTriangleCount() * 3 - 1)

                    lastTriangleIndex = GetTriangleCount() * 3 - 1

                    streamFaceIndex = 0
                    While streamFaceIndex <= lastTriangleIndex

                        ' The decoded value times 24 is the byte offset of that vertex's three
                        ' doubles; for example, value 5 seeks to byte 120.
                        vertexOffset = ReadValue(CType(indexStream, ContiguousMemoryStream), indexEncoding) * 24
                        vertexStream.Seek(vertexOffset, SeekOrigin.Begin)

                        v1 = New Vertex3D(vertexStream.ReadDouble, vertexStream.ReadDouble, vertexStream.ReadDouble)

                        Dim streamVertexIndex As Integer = 0
                        ' faceIndex counts the distinct vertices found so far, so new vertices are
                        ' numbered 0, 1, 2 in order of first appearance, and a repeated vertex
                        ' takes the number it already has.
                        If distinctCoordinates.TryGetValue(v1, streamVertexIndex) Then
                            triangleIndex(streamFaceIndex) = streamVertexIndex
                        Else
                            Dim pos As Integer = faceIndex * 3
                            triangleIndex(streamFaceIndex) = faceIndex
                            distinctCoordinates.Add(v1, faceIndex)
                            faceIndex += 1
                        End If

                        streamFaceIndex += 1

                    End While


                    ' Three values per distinct vertex, written in the order the dictionary
                    ' enumerates its keys.
                    ReDim vertexCoordinates(distinctCoordinates.Count() * 3 - 1)

                    streamFaceIndex = 0
                    For Each v In distinctCoordinates.Keys
                        vertexCoordinates(streamFaceIndex + 0) = v.X
                        vertexCoordinates(streamFaceIndex + 1) = v.Y
                        vertexCoordinates(streamFaceIndex + 2) = v.Z

                        streamFaceIndex += 3

                    Next

                End Sub


                ''' <summary>
                ''' Works like the position-only extraction, but the key is position plus normal, so
                ''' one point with two different normals becomes two output vertices. triangleIndex
                ''' and vertexNormalReUseIndex are filled in place, so the caller must size them for
                ''' at least GetTriangleCount() * 3 and GetSkippedCount() entries. The coordinate
                ''' and normal arrays are allocated here only when vertexCoordinates is Nothing or
                ''' empty.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Private Sub ExtractGeomNormalReUseReadColl(ByRef sizeOfVertexCollectionRef As Integer, ByRef vertexCoordinates() As Double, ByRef normalCoordinates() As Double, triangleIndex() As Integer, vertexNormalReUseIndex() As Integer)

                    'Sort geometry
                    Dim streamFaceIndex As Integer
                    Dim vertexOffset As Integer
                    Dim normalOffset As Integer
                    Dim vertexIndex As Integer
                    'Final coordinates values
                    Dim v1 As Vertex3DWithNormal
                    ' Extract only unique coords and save their indices to assign them in the next array in the geometry pipeline
                    Dim distinctCoordinates As Dictionary(Of Vertex3DWithNormal, Integer)
                    Dim lastTriangleIndex As Integer
                    Dim lastReUseIndex As Integer

                    'Reset the Stream
                    indexStream.Position = 0
                    normalIndexStream.Position = 0
                    faceIndexStream.Position = 0
                    headerStream.Position = 0
                    vertexStream.Position = 0
                    normalStream.Position = 0

                    distinctCoordinates = New Dictionary(Of Vertex3DWithNormal, Integer)()

                    lastTriangleIndex = GetTriangleCount() * 3 - 1

                    streamFaceIndex = 0
                    While streamFaceIndex <= lastTriangleIndex

                        ' Vertex and normal come from separate index streams with their own
                        ' encodings, so corner i pairs the i-th entry of each stream.
                        vertexOffset = ReadValue(CType(indexStream, ContiguousMemoryStream), indexEncoding) * 24
                        vertexStream.Seek(vertexOffset, SeekOrigin.Begin)
                        normalOffset = ReadValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding) * 24
                        normalStream.Seek(normalOffset, SeekOrigin.Begin)

                        v1 = New Vertex3DWithNormal(vertexStream.ReadDouble, vertexStream.ReadDouble, vertexStream.ReadDouble, normalStream.ReadDouble, normalStream.ReadDouble, normalStream.ReadDouble)

                        Dim streamVertexIndex As Integer = 0
                        If distinctCoordinates.TryGetValue(v1, streamVertexIndex) Then
                            'set stream VertexIndex
                            triangleIndex(streamFaceIndex) = streamVertexIndex
                        Else
                            Dim pos As Integer = vertexIndex * 3
                            triangleIndex(streamFaceIndex) = vertexIndex
                            distinctCoordinates.Add(v1, vertexIndex)
                            vertexIndex += 1
                        End If

                        'Increase stream index for each graph vertex.
                        'Different value to the ascending vertexIndex
                        streamFaceIndex += 1

                    End While

                    ' The second pass reads GetSkippedCount() pairs: a vertex value from
                    ' faceIndexStream and a normal value from headerStream. vertexIndex is not
                    ' reset, so vertices first seen here are numbered after those from the
                    ' triangle pass.
                    lastReUseIndex = GetSkippedCount() - 1

                    streamFaceIndex = 0
                    While streamFaceIndex <= lastReUseIndex

                        vertexOffset = ReadValue(CType(faceIndexStream, ContiguousMemoryStream), indexEncoding) * 24
                        ' The normal value is read even when the vertex value is negative, which
                        ' keeps headerStream advancing in step with faceIndexStream.
                        normalOffset = ReadValue(CType(headerStream, ContiguousMemoryStream), normalEncoding) * 24

                        ' A negative value is not looked up. Dividing the offset back by 24 stores
                        ' the decoded value itself; for example, a read of -1 gives offset -24,
                        ' and the stored entry is -1.
                        If vertexOffset >= 0 Then
                            vertexStream.Seek(vertexOffset, SeekOrigin.Begin)
                            normalStream.Seek(normalOffset, SeekOrigin.Begin)

                            v1 = New Vertex3DWithNormal(vertexStream.ReadDouble, vertexStream.ReadDouble, vertexStream.ReadDouble, normalStream.ReadDouble, normalStream.ReadDouble, normalStream.ReadDouble)

                            Dim reUseIndex As Integer = 0
                            If distinctCoordinates.TryGetValue(v1, reUseIndex) Then
                                vertexNormalReUseIndex(streamFaceIndex) = reUseIndex
                            Else
                                Dim pos As Integer = vertexIndex * 3
                                vertexNormalReUseIndex(streamFaceIndex) = vertexIndex
                                distinctCoordinates.Add(v1, vertexIndex)
                                vertexIndex += 1
                            End If
                        Else
                            vertexNormalReUseIndex(streamFaceIndex) = CInt(vertexOffset / 24)
                        End If

                        streamFaceIndex += 1

                    End While

                    'Reset array of coords with new size
                    If vertexCoordinates Is Nothing OrElse vertexCoordinates.Length = 0 Then
                        ReDim vertexCoordinates(distinctCoordinates.Count() * 3 - 1)
                        ReDim normalCoordinates(distinctCoordinates.Count() * 3 - 1)
                    End If

                    streamFaceIndex = 0
                    ' Positions and normals share one running offset, so vertex k occupies
                    ' elements 3k to 3k+2 in both arrays.
                    For Each v In distinctCoordinates.Keys

                        vertexCoordinates(streamFaceIndex) = v.X
                        vertexCoordinates(streamFaceIndex + 1) = v.Y
                        vertexCoordinates(streamFaceIndex + 2) = v.Z

                        normalCoordinates(streamFaceIndex) = v.Xn
                        normalCoordinates(streamFaceIndex + 1) = v.Yn
                        normalCoordinates(streamFaceIndex + 2) = v.Zn

                        streamFaceIndex += 3

                    Next

                    'Assign reference for the size of vertex and Normal collection
                    sizeOfVertexCollectionRef = distinctCoordinates.Count()

                End Sub

                ''' <summary>
                ''' Position-only counterpart of the previous method in which all three arrays come
                ''' from the caller. vertexCoordinates is written as each new vertex is found, so
                ''' after the call its first sizeOfVertexCollectionRef * 3 entries are valid. The
                ''' normal index and header streams are still read and the normal stream still
                ''' seeked, so every stream advances as in the normal-carrying variant, although no
                ''' normal value reaches the output.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Private Sub ExtractGeomReUseReadColl(ByRef sizeOfVertexCollectionRef As Integer, vertexCoordinates() As Double, triangleIndex() As Integer, vertexNormalReUseIndex() As Integer)

                    Dim streamFaceIndex As Integer
                    Dim vertexOffset As Integer
                    Dim normalOffset As Integer
                    Dim vertexIndex As Integer
                    Dim v1 As Vertex3D
                    Dim distinctCoordinates As Dictionary(Of Vertex3D, Integer)
                    Dim lastTriangleIndex As Integer
                    Dim lastReUseIndex As Integer

                    'Reset the Stream
                    indexStream.Position = 0
                    normalIndexStream.Position = 0
                    faceIndexStream.Position = 0
                    headerStream.Position = 0
                    vertexStream.Position = 0
                    normalStream.Position = 0

                    distinctCoordinates = New Dictionary(Of Vertex3D, Integer)

                    lastTriangleIndex = GetTriangleCount() * 3 - 1

                    streamFaceIndex = 0
                    While streamFaceIndex <= lastTriangleIndex

                        vertexOffset = ReadValue(CType(indexStream, ContiguousMemoryStream), indexEncoding) * 24
                        vertexStream.Seek(vertexOffset, SeekOrigin.Begin)
                        normalOffset = ReadValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding) * 24
                        normalStream.Seek(normalOffset, SeekOrigin.Begin)

                        v1 = New Vertex3D(
                            vertexStream.ReadDouble, 'X
                            vertexStream.ReadDouble, 'Y
                            vertexStream.ReadDouble) 'Z

                        Dim streamVertexIndex As Integer = 0
                        If distinctCoordinates.TryGetValue(v1, streamVertexIndex) Then
                            triangleIndex(streamFaceIndex) = streamVertexIndex
                        Else
                            ' The new vertex goes straight into slot vertexIndex * 3; for example,
                            ' the third distinct vertex fills elements 6 to 8.
                            Dim pos As Integer = vertexIndex * 3
                            vertexCoordinates(pos) = v1.X
                            vertexCoordinates(pos + 1) = v1.Y
                            vertexCoordinates(pos + 2) = v1.Z

                            triangleIndex(streamFaceIndex) = vertexIndex
                            distinctCoordinates.Add(v1, vertexIndex)
                            vertexIndex += 1
                        End If

                        streamFaceIndex += 1

                    End While

                    ' The skipped-entry pass continues the numbering from the triangle pass, so
                    ' vertices first met here are appended to vertexCoordinates after the triangle
                    ' vertices.
                    lastReUseIndex = GetSkippedCount() - 1

                    streamFaceIndex = 0
                    While streamFaceIndex <= lastReUseIndex

                        vertexOffset = ReadValue(CType(faceIndexStream, ContiguousMemoryStream), indexEncoding) * 24
                        normalOffset = ReadValue(CType(headerStream, ContiguousMemoryStream), normalEncoding) * 24

                        ' Negative values are passed through unchanged, exactly as in the
                        ' normal-carrying variant.
                        If vertexOffset >= 0 Then
                            vertexStream.Seek(vertexOffset, SeekOrigin.Begin)
                            normalStream.Seek(normalOffset, SeekOrigin.Begin)

                            v1 = New Vertex3D(
                                vertexStream.ReadDouble, 'X
                                vertexStream.ReadDouble, 'Y
                                vertexStream.ReadDouble) 'Z

                            Dim reUseIndex As Integer = 0
                            If distinctCoordinates.TryGetValue(v1, reUseIndex) Then
                                vertexNormalReUseIndex(streamFaceIndex) = reUseIndex
                            Else
                                Dim pos As Integer = vertexIndex * 3
                                vertexCoordinates(pos) = v1.X
                                vertexCoordinates(pos + 1) = v1.Y
                                vertexCoordinates(pos + 2) = v1.Z

                                vertexNormalReUseIndex(streamFaceIndex) = vertexIndex
                                distinctCoordinates.Add(v1, vertexIndex)
                                vertexIndex += 1
                            End If
                        Else
                            vertexNormalReUseIndex(streamFaceIndex) = CInt(vertexOffset / 24)
                        End If

                        streamFaceIndex += 1

                    End While

                    ' Only this count tells the caller how much of its preallocated
                    ' vertexCoordinates was filled.
                    sizeOfVertexCollectionRef = distinctCoordinates.Count()

                End Sub
            End Class
        End Namespace
    End Namespace

End Namespace
