' Turns triangle meshes into one packed byte stream and reads that stream back as triangles or
' flat arrays. Every write method builds the same layout: a block of TriangleCount*3 vertex
' indices, then one record per vertex (three Single coordinates, plus three Int16 normal
' components when normals are stored), then, for the face variants only, FaceCount face indices.
' Each writer sets the shared counts, index widths and m_VerticiesHaveNormals, sizes a
' ChunkedMemoryStream from them, and fills it before handing it to Compress. The readers get the
' stream back through GetStream and rely on those same counts and widths to locate each section,
' so they only give correct results after a matching write has set that state.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshSerialization

    ''' <summary>
    ''' Mesh codec on top of MeshBuilderBase. The base class owns the counts, the index widths, the
    ''' byte collection and the storage target, and this class fills them through its Set* calls and
    ''' properties.
    ''' </summary>
    Friend NotInheritable Class TriangleMeshCodec
        Inherits MeshBuilderBase

#Region "Properties"

        ''' <summary>
        ''' Holds whatever the most recent write method stored. The readers use it to choose between
        ''' 18-byte vertex records and position-only records, so it has to match the layout of the
        ''' bytes currently held.
        ''' </summary>
        Friend Overrides ReadOnly Property VerticiesHaveNormals As Boolean
            Get
                Return m_VerticiesHaveNormals
            End Get
        End Property

#End Region

#Region "Creation"

        ''' <summary>
        ''' Builds a shared-vertex mesh from individual triangles. A first pass gives each distinct
        ''' vertex an index in first-seen order and counts the triangles. A second pass writes three
        ''' indices per triangle, and then the distinct vertices are written in index order. The
        ''' triangles sequence is enumerated twice, so it must yield the same triangles in the same
        ''' order both times. A vertex that was not seen in the first pass has no entry in
        ''' triangleIndicies and its lookup fails.
        ''' </summary>
        Friend Overrides Sub WriteTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal reserved As Int32)
            Dim s As ChunkedMemoryStream
            Dim valueSize As Int32
            Dim triangle As Triangle3D
            Dim vertex As Vertex3D
            Dim vertexIndex As Int32
            Dim vertexCollection As ChainedList(Of Vertex3D)
            Dim triangleIndicies As ChainedDictionary(Of Vertex3D, Int32)

            ' Set before any bytes are written so that the flag always describes the layout
            ' produced by this call, whichever writer ran before.
            m_VerticiesHaveNormals = False
            triangleIndicies = New ChainedDictionary(Of Vertex3D, Int32)()
            vertexCollection = New ChainedList(Of Vertex3D)()
            ' The count starts at zero and grows one step per triangle, because the number of
            ' triangles in the sequence is not known until it has been fully enumerated.
            SetTriangleCount(0)
            For Each triangle In triangles
                IncrementTriangleCount()
                ' vertexIndex starts at zero, the default for a local. Example: triangles (A,B,C)
                ' and (C,B,D) map A→0, B→1, C→2, D→3. The second triangle adds only D, so four
                ' vertices are stored for two triangles.
                If Not triangleIndicies.ContainsKey(triangle.Vertex1) Then
                    triangleIndicies.Add(triangle.Vertex1, vertexIndex)
                    vertexCollection.Add(triangle.Vertex1)
                    vertexIndex += 1
                End If
                If Not triangleIndicies.ContainsKey(triangle.Vertex2) Then
                    triangleIndicies.Add(triangle.Vertex2, vertexIndex)
                    vertexCollection.Add(triangle.Vertex2)
                    vertexIndex += 1
                End If
                If Not triangleIndicies.ContainsKey(triangle.Vertex3) Then
                    triangleIndicies.Add(triangle.Vertex3, vertexIndex)
                    vertexCollection.Add(triangle.Vertex3)
                    vertexIndex += 1
                End If
            Next

            ' The index width depends on the number of distinct vertices, so it can only be chosen
            ' after the first pass. The buffer size is the index block (3 indices per triangle at
            ' IndexByteSize bytes each) plus one VertexByteSize record per vertex.
            IndexByteSize = GetIndexByteSize(triangleIndicies.Count)
            valueSize = TriangleCount * 3 * IndexByteSize
            SetVertexCount(triangleIndicies.Count)
            valueSize += VertexCount * VertexByteSize

            ' The backing collection is created from the computed size and kept in the base class.
            ' The stream written here wraps that collection.
            MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
            s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

            ' The second pass writes indices in the order the triangles are enumerated. Readers
            ' rebuild the triangles in this same order.
            For Each triangle In triangles
                WriteIndexValue(s, IndexByteSize, triangleIndicies(triangle.Vertex1))
                WriteIndexValue(s, IndexByteSize, triangleIndicies(triangle.Vertex2))
                WriteIndexValue(s, IndexByteSize, triangleIndicies(triangle.Vertex3))
            Next

            ' Vertices are written in the order they were added to vertexCollection, so the record
            ' at position k is the vertex that was given index k in the first pass.
            For Each vertex In vertexCollection
                s.WriteSingle(vertex.X)
                s.WriteSingle(vertex.Y)
                s.WriteSingle(vertex.Z)
            Next

            ' Passes the filled stream and the storage target to the base class. The readers later
            ' ask GetStream for a stream using the same target and DataCubeByteCollection.
            Compress(s, CType(StorageTarget, BufferTarget))
            s = Nothing
            triangleIndicies = Nothing
            vertexCollection = Nothing
        End Sub

        ''' <summary>
        ''' Works like WriteTriangles, but the dictionary key is the whole Vertex3DWithNormal. Two
        ''' vertices are merged only when the key type considers them equal, and each vertex record
        ''' also carries three encoded normal components.
        ''' </summary>
        Friend Overrides Sub WriteTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal reserved As Int32)
            Dim s As ChunkedMemoryStream
            Dim valueSize As Int32
            Dim triangle As Triangle3DWithNormals
            Dim vertex As Vertex3DWithNormal
            Dim vertexIndex As Int32
            Dim vertexCollection As ChainedList(Of Vertex3DWithNormal)
            Dim triangleIndicies As ChainedDictionary(Of Vertex3DWithNormal, Int32)

            ' Marks the 18-byte record layout, which ReadTrianglesWithNormals and the other
            ' normal-aware readers expect.
            m_VerticiesHaveNormals = True
            triangleIndicies = New ChainedDictionary(Of Vertex3DWithNormal, Int32)()
            vertexCollection = New ChainedList(Of Vertex3DWithNormal)()
            SetTriangleCount(0)
            For Each triangle In triangles
                IncrementTriangleCount()
                If Not triangleIndicies.ContainsKey(triangle.Vertex1) Then
                    triangleIndicies.Add(triangle.Vertex1, vertexIndex)
                    vertexCollection.Add(triangle.Vertex1)
                    vertexIndex += 1
                End If
                If Not triangleIndicies.ContainsKey(triangle.Vertex2) Then
                    triangleIndicies.Add(triangle.Vertex2, vertexIndex)
                    vertexCollection.Add(triangle.Vertex2)
                    vertexIndex += 1
                End If
                If Not triangleIndicies.ContainsKey(triangle.Vertex3) Then
                    triangleIndicies.Add(triangle.Vertex3, vertexIndex)
                    vertexCollection.Add(triangle.Vertex3)
                    vertexIndex += 1
                End If
            Next

            IndexByteSize = GetIndexByteSize(triangleIndicies.Count)
            valueSize = TriangleCount * 3 * IndexByteSize
            SetVertexCount(vertexCollection.Count)
            SetNormalCount(vertexCollection.Count)
            ' Each record takes 18 bytes: three 4-byte Singles (12) plus three 2-byte Int16 normal
            ' components (6). Example: 2 triangles, 4 vertices and a 2-byte index width give 2*3*2
            ' + 4*18 = 84 bytes.
            valueSize += VertexCount * 18

            MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
            s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

            For Each triangle In triangles
                WriteIndexValue(s, IndexByteSize, triangleIndicies(triangle.Vertex1))
                WriteIndexValue(s, IndexByteSize, triangleIndicies(triangle.Vertex2))
                WriteIndexValue(s, IndexByteSize, triangleIndicies(triangle.Vertex3))
            Next

            For Each vertex In vertexCollection
                s.WriteSingle(vertex.X)
                s.WriteSingle(vertex.Y)
                s.WriteSingle(vertex.Z)
                ' A component passes the validity check only if it lies within -1..1, so
                ' multiplying by 10000 stays within ±10000, well inside the Int16 range. Example:
                ' 0.70711 becomes 7071 after rounding, and it reads back as 0.7071.
                If IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                    s.WriteInt16(CShort(CSng(vertex.Xn * 10000)))
                    s.WriteInt16(CShort(CSng(vertex.Yn * 10000)))
                    s.WriteInt16(CShort(CSng(vertex.Zn * 10000)))
                Else
                    ' An unusable normal is stored as InvalidNormalMarker followed by two zeros,
                    ' so the record keeps its 18 bytes and the positions of all later records are
                    ' unchanged.
                    s.WriteInt16(InvalidNormalMarker)
                    s.WriteInt16(0)
                    s.WriteInt16(0)
                End If
            Next

            Compress(s, CType(StorageTarget, BufferTarget))
            s = Nothing
            triangleIndicies = Nothing
            vertexCollection = Nothing
        End Sub

        ''' <summary>
        ''' Stores a mesh given as a flat xyz array and a flat index array. If numVertices differs
        ''' from numTriangles*3, the input is taken as already indexed and copied as it is. If they
        ''' are equal, every triangle is assumed to have its own three vertices, and identical
        ''' vertices are merged before writing.
        ''' </summary>
        Friend Overrides Sub WriteIndexedVertices(ByVal verticies() As Single, ByVal triangleIndicies() As Int32, ByVal numVertices As Int32, ByVal numTriangles As Int32)
            Dim i As Int32 '    simple loop-counter
            Dim index As Int32
            Dim vertexIndex As Int32
            Dim oldIndex As Int32
            Dim s As ChunkedMemoryStream = Nothing
            Dim valueSize As Int32
            Dim vertex As Vertex3D
            Dim vertexCollection As ChainedList(Of Vertex3D) = Nothing
            Dim vertexToIndex As ChainedDictionary(Of Vertex3D, Int32) = Nothing
            Dim indexToIndex As ChainedDictionary(Of Int32, Int32) = Nothing

            m_VerticiesHaveNormals = False
            SetTriangleCount(numTriangles)
            ' Example: a cube with 8 shared vertices and 12 triangles (8 ≠ 36) is copied as it is.
            ' The same cube given as 36 separate corners takes the merge path, where equal corners
            ' collapse into shared vertices.
            If numVertices <> numTriangles * 3 Then
                SetVertexCount(numVertices)
                IndexByteSize = GetIndexByteSize(VertexCount)
                valueSize = TriangleCount * 3 * IndexByteSize
                valueSize += VertexCount * VertexByteSize
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                ' Indices are written as given. They must fit in the width chosen from
                ' VertexCount, and triangleIndicies must hold at least numTriangles*3 entries.
                For i = 0 To TriangleCount * 3 - 1
                    WriteIndexValue(s, IndexByteSize, triangleIndicies(i))
                Next
                ' Copies numVertices*3 Singles, which are the x, y, z values of each vertex one
                ' after another.
                For i = 0 To VertexCount * 3 - 1
                    s.WriteSingle(verticies(i))
                Next
            Else
                ' vertexToIndex maps each distinct vertex to its new index. indexToIndex maps each
                ' original vertex position to that new index, so the caller's triangle indices can
                ' be rewritten afterwards.
                vertexToIndex = New ChainedDictionary(Of Vertex3D, Int32)()
                vertexCollection = New ChainedList(Of Vertex3D)()
                indexToIndex = New ChainedDictionary(Of Int32, Int32)(numVertices)
                oldIndex = 0
                vertexIndex = 0
                ' i moves to the start of each xyz triple. With numVertices = 0 the upper bound is
                ' -3, so the loop body never runs.
                For i = 0 To (numVertices - 1) * 3 Step 3
                    vertex = New Vertex3D(verticies(i), verticies(i + 1), verticies(i + 2))
                    ' A vertex seen before reuses its existing index. A new vertex gets the next
                    ' free index and is appended, which keeps the list position equal to the
                    ' index.
                    If Not vertexToIndex.TryGetValue(vertex, index) Then
                        index = vertexIndex
                        vertexToIndex.Add(vertex, index)
                        vertexCollection.Add(vertex)
                        vertexIndex += 1
                    End If
                    ' Example: input vertices A,B,C,A,C,D produce indexToIndex 0→0, 1→1, 2→2, 3→0,
                    ' 4→2, 5→3.
                    indexToIndex.Add(oldIndex, index)
                    oldIndex += 1
                Next

                ' The vertex count, the index width and the buffer size all follow the merged
                ' count, not numVertices.
                SetVertexCount(vertexCollection.Count)
                IndexByteSize = GetIndexByteSize(VertexCount)
                valueSize = TriangleCount * 3 * IndexByteSize
                valueSize += VertexCount * VertexByteSize
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                For i = 0 To TriangleCount * 3 - 1
                    ' Every original index is translated through indexToIndex. An index outside
                    ' 0..numVertices-1 has no entry, and the lookup fails.
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i)))
                Next
                For Each vertex In vertexCollection
                    s.WriteSingle(vertex.X)
                    s.WriteSingle(vertex.Y)
                    s.WriteSingle(vertex.Z)
                Next
            End If

            Compress(s, CType(StorageTarget, BufferTarget))
            s = Nothing
            vertexToIndex = Nothing
            indexToIndex = Nothing
            vertexCollection = Nothing
        End Sub

        ''' <summary>
        ''' Same as WriteIndexedVertices, but each input vertex takes six Singles: the position
        ''' followed by the normal. Each stored vertex takes an 18-byte record. On the copy path,
        ''' triangles that refer to a vertex beyond the stored count are dropped rather than
        ''' written.
        ''' </summary>
        Friend Overrides Sub WriteIndexedVerticesWithNormals(ByVal verticies() As Single, ByVal triangleIndicies() As Int32, ByVal numVertices As Int32, ByVal numTriangles As Int32)
            Dim i As Int32 '    simple loop-counter
            Dim index As Int32
            Dim vertexIndex As Int32
            Dim oldIndex As Int32
            Dim s As ChunkedMemoryStream = Nothing
            Dim valueSize As Int32
            Dim indexSize As Int32
            Dim maxVertex As Int32
            Dim validTriangles As Int32
            Dim vertex As Vertex3DWithNormal
            Dim vertexCollection As ChainedList(Of Vertex3DWithNormal) = Nothing
            Dim vertexToIndex As ChainedDictionary(Of Vertex3DWithNormal, Int32) = Nothing
            Dim indexToIndex As ChainedDictionary(Of Int32, Int32) = Nothing

            m_VerticiesHaveNormals = True
            SetTriangleCount(numTriangles)
            If numVertices <> numTriangles * 3 Then
                SetVertexCount(numVertices)
                IndexByteSize = GetIndexByteSize(VertexCount)
                indexSize = 3 * IndexByteSize
                valueSize = TriangleCount * indexSize
                valueSize += VertexCount * 18
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                ' Only the upper bound is tested. A triangle with any index greater than maxVertex
                ' is skipped and takes one off validTriangles.
                maxVertex = VertexCount - 1
                validTriangles = TriangleCount
                For i = 0 To TriangleCount * 3 - 1 Step 3
                    If triangleIndicies(i) > maxVertex OrElse triangleIndicies(i + 1) > maxVertex OrElse triangleIndicies(i + 2) > maxVertex Then
                        validTriangles -= 1
                    Else
                        WriteIndexValue(s, IndexByteSize, triangleIndicies(i))
                        WriteIndexValue(s, IndexByteSize, triangleIndicies(i + 1))
                        WriteIndexValue(s, IndexByteSize, triangleIndicies(i + 2))
                    End If
                Next
                ' The count must equal the number of index triples actually written, because
                ' readers compute the start of the vertex block as TriangleCount*3*IndexByteSize.
                ' Example: 10 triangles with 2 dropped and a 2-byte index width put the vertices
                ' at byte 48, not 60.
                SetTriangleCount(validTriangles)

                ' Reads the input with a stride of six Singles per vertex, but writes three
                ' Singles plus three encoded Int16 components.
                For i = 0 To VertexCount * 6 - 1 Step 6
                    s.WriteSingle(verticies(i))
                    s.WriteSingle(verticies(i + 1))
                    s.WriteSingle(verticies(i + 2))
                    If IsValidNormal(verticies(i + 3), verticies(i + 4), verticies(i + 5)) Then
                        s.WriteInt16(CShort(verticies(i + 3) * 10000))
                        s.WriteInt16(CShort(verticies(i + 4) * 10000))
                        s.WriteInt16(CShort(verticies(i + 5) * 10000))
                    Else
                        s.WriteInt16(InvalidNormalMarker)
                        s.WriteInt16(0)
                        s.WriteInt16(0)
                    End If
                Next
            Else
                vertexToIndex = New ChainedDictionary(Of Vertex3DWithNormal, Int32)()
                vertexCollection = New ChainedList(Of Vertex3DWithNormal)()
                indexToIndex = New ChainedDictionary(Of Int32, Int32)(numVertices)
                oldIndex = 0
                vertexIndex = 0
                ' Six Singles per vertex make up the key, so vertices with equal positions but
                ' different normals stay separate if the key type compares all six values.
                For i = 0 To (numVertices - 1) * 6 Step 6
                    vertex = New Vertex3DWithNormal(verticies(i), verticies(i + 1), verticies(i + 2), verticies(i + 3), verticies(i + 4), verticies(i + 5))
                    If Not vertexToIndex.TryGetValue(vertex, index) Then
                        index = vertexIndex
                        vertexToIndex.Add(vertex, index)
                        vertexCollection.Add(vertex)
                        vertexIndex += 1
                    End If
                    indexToIndex.Add(oldIndex, index)
                    oldIndex += 1
                Next

                ' The normal count follows the merged vertex count, because every stored vertex
                ' carries exactly one normal.
                SetVertexCount(vertexCollection.Count)
                SetNormalCount(vertexCollection.Count)
                IndexByteSize = GetIndexByteSize(VertexCount)
                valueSize = TriangleCount * 3 * IndexByteSize
                valueSize += VertexCount * 18
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                ' i moves in steps of three over each triangle's index triple. With TriangleCount
                ' = 0 the bound is -3 and nothing is written.
                For i = 0 To (TriangleCount - 1) * 3 Step 3
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i)))
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i + 1)))
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i + 2)))
                Next

                For Each vertex In vertexCollection
                    s.WriteSingle(vertex.X)
                    s.WriteSingle(vertex.Y)
                    s.WriteSingle(vertex.Z)
                    If IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        s.WriteInt16(CShort(vertex.Xn * 10000))
                        s.WriteInt16(CShort(vertex.Yn * 10000))
                        s.WriteInt16(CShort(vertex.Zn * 10000))
                    Else
                        s.WriteInt16(InvalidNormalMarker)
                        s.WriteInt16(0)
                        s.WriteInt16(0)
                    End If
                Next
            End If

            Compress(s, CType(StorageTarget, BufferTarget))
            s = Nothing
            vertexToIndex = Nothing
            indexToIndex = Nothing
            vertexCollection = Nothing
        End Sub

        ''' <summary>
        ''' Same two paths as WriteIndexedVertices, with a third block added at the end of the
        ''' stream: FaceCount face indices, each FaceIndexByteSize bytes wide. The face indices are
        ''' written exactly as given on both paths and are not remapped by vertex merging.
        ''' </summary>
        Friend Overrides Sub WriteIndexedTriangles(ByVal verticies() As Single, ByVal triangleIndicies() As Int32, ByVal faceIndicies() As Int32, ByVal numVertices As Int32, ByVal numTriangles As Int32, ByVal numFaces As Int32)
            Dim i As Int32 '    simple loop-counter
            Dim index As Int32
            Dim vertexIndex As Int32
            Dim oldIndex As Int32
            Dim s As ChunkedMemoryStream = Nothing
            Dim valueSize As Int32
            Dim vertex As Vertex3D
            Dim vertexCollection As ChainedList(Of Vertex3D) = Nothing
            Dim vertexToIndex As ChainedDictionary(Of Vertex3D, Int32) = Nothing
            Dim indexToIndex As ChainedDictionary(Of Int32, Int32) = Nothing

            m_VerticiesHaveNormals = False
            SetTriangleCount(numTriangles)
            ' Set early because FaceCount determines the face index width and the size of the
            ' final section.
            SetFaceCount(numFaces)
            If numVertices <> numTriangles * 3 Then
                SetVertexCount(numVertices)
                IndexByteSize = GetIndexByteSize(VertexCount)
                ' The width of the face indices is chosen from the face count, separately from the
                ' width of the vertex indices.
                FaceIndexByteSize = GetFaceIndexByteSize(FaceCount)
                valueSize = TriangleCount * 3 * IndexByteSize
                valueSize += VertexCount * VertexByteSize
                valueSize += FaceCount * IndexByteSize
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                For i = 0 To TriangleCount * 3 - 1
                    WriteIndexValue(s, IndexByteSize, triangleIndicies(i))
                Next
                For i = 0 To VertexCount * 3 - 1
                    s.WriteSingle(verticies(i))
                Next
                ' Face indices come after the vertex block. ReadMeshArrays and ReadIndexBuffer
                ' reach them only by reading past both earlier sections.
                For i = 0 To FaceCount - 1
                    WriteIndexValue(s, FaceIndexByteSize, faceIndicies(i))
                Next
            Else
                vertexToIndex = New ChainedDictionary(Of Vertex3D, Int32)()
                vertexCollection = New ChainedList(Of Vertex3D)()
                indexToIndex = New ChainedDictionary(Of Int32, Int32)(numVertices)
                oldIndex = 0
                vertexIndex = 0
                For i = 0 To (numVertices - 1) * 3 Step 3
                    vertex = New Vertex3D(verticies(i), verticies(i + 1), verticies(i + 2))
                    If Not vertexToIndex.TryGetValue(vertex, index) Then
                        index = vertexIndex
                        vertexToIndex.Add(vertex, index)
                        vertexCollection.Add(vertex)
                        vertexIndex += 1
                    End If
                    indexToIndex.Add(oldIndex, index)
                    oldIndex += 1
                Next

                SetVertexCount(vertexCollection.Count)
                IndexByteSize = GetIndexByteSize(VertexCount)
                FaceIndexByteSize = GetFaceIndexByteSize(FaceCount)
                valueSize = TriangleCount * 3 * IndexByteSize
                valueSize += VertexCount * VertexByteSize
                valueSize += FaceCount * IndexByteSize
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                For i = 0 To TriangleCount * 3 - 1
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i)))
                Next
                For Each vertex In vertexCollection
                    s.WriteSingle(vertex.X)
                    s.WriteSingle(vertex.Y)
                    s.WriteSingle(vertex.Z)
                Next
                ' Face indices are copied as they are, even after vertex merging, so they keep
                ' whatever meaning the caller gave them.
                For i = 0 To FaceCount - 1
                    WriteIndexValue(s, FaceIndexByteSize, faceIndicies(i))
                Next
            End If

            Compress(s, CType(StorageTarget, BufferTarget))
            s = Nothing
            vertexToIndex = Nothing
            indexToIndex = Nothing
            vertexCollection = Nothing
        End Sub

        ''' <summary>
        ''' Combines the normal-bearing vertex records of WriteIndexedVerticesWithNormals with the
        ''' trailing face block of WriteIndexedTriangles. On the copy path, triangles with
        ''' out-of-range indices are dropped and TriangleCount is reduced to match.
        ''' </summary>
        Friend Overrides Sub WriteIndexedTrianglesWithNormals(ByVal verticies() As Single, ByVal triangleIndicies() As Int32, ByVal faceIndicies() As Int32, ByVal numVertices As Int32, ByVal numTriangles As Int32, ByVal numFaces As Int32)
            Dim i As Int32 '    simple loop-counter
            Dim index As Int32
            Dim vertexIndex As Int32
            Dim oldIndex As Int32
            Dim s As ChunkedMemoryStream = Nothing
            Dim valueSize As Int32
            Dim indexSize As Int32
            Dim maxVertex As Int32
            Dim validTriangles As Int32
            Dim vertex As Vertex3DWithNormal
            Dim vertexCollection As ChainedList(Of Vertex3DWithNormal) = Nothing
            Dim vertexToIndex As ChainedDictionary(Of Vertex3DWithNormal, Int32) = Nothing
            Dim indexToIndex As ChainedDictionary(Of Int32, Int32) = Nothing

            m_VerticiesHaveNormals = True
            SetTriangleCount(numTriangles)
            SetFaceCount(numFaces)
            If numVertices <> numTriangles * 3 Then
                SetVertexCount(numVertices)
                IndexByteSize = GetIndexByteSize(VertexCount)
                FaceIndexByteSize = GetFaceIndexByteSize(FaceCount)
                indexSize = 3 * IndexByteSize
                valueSize = TriangleCount * indexSize
                valueSize += VertexCount * 18
                valueSize += FaceCount * IndexByteSize
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                maxVertex = VertexCount - 1
                validTriangles = TriangleCount
                ' A triangle is kept only if all three of its indices are at most VertexCount-1.
                For i = 0 To TriangleCount * 3 - 1 Step 3
                    If triangleIndicies(i) > maxVertex OrElse triangleIndicies(i + 1) > maxVertex OrElse triangleIndicies(i + 2) > maxVertex Then
                        validTriangles -= 1
                    Else
                        WriteIndexValue(s, IndexByteSize, triangleIndicies(i))
                        WriteIndexValue(s, IndexByteSize, triangleIndicies(i + 1))
                        WriteIndexValue(s, IndexByteSize, triangleIndicies(i + 2))
                    End If
                Next
                ' Resets the count to the triples actually written, so that readers locate the
                ' vertex block and the face block correctly.
                SetTriangleCount(validTriangles)

                For i = 0 To VertexCount * 6 - 1 Step 6
                    s.WriteSingle(verticies(i))
                    s.WriteSingle(verticies(i + 1))
                    s.WriteSingle(verticies(i + 2))
                    If IsValidNormal(verticies(i + 3), verticies(i + 4), verticies(i + 5)) Then
                        s.WriteInt16(CShort(verticies(i + 3) * 10000))
                        s.WriteInt16(CShort(verticies(i + 4) * 10000))
                        s.WriteInt16(CShort(verticies(i + 5) * 10000))
                    Else
                        s.WriteInt16(InvalidNormalMarker)
                        s.WriteInt16(0)
                        s.WriteInt16(0)
                    End If
                Next

                ' The face block follows the 18-byte vertex records and always holds FaceCount
                ' entries, whatever number of triangles was dropped.
                For i = 0 To FaceCount - 1
                    WriteIndexValue(s, FaceIndexByteSize, faceIndicies(i))
                Next
            Else
                vertexToIndex = New ChainedDictionary(Of Vertex3DWithNormal, Int32)()
                vertexCollection = New ChainedList(Of Vertex3DWithNormal)()
                indexToIndex = New ChainedDictionary(Of Int32, Int32)(numVertices)
                oldIndex = 0
                vertexIndex = 0
                For i = 0 To (numVertices - 1) * 6 Step 6
                    vertex = New Vertex3DWithNormal(verticies(i), verticies(i + 1), verticies(i + 2), verticies(i + 3), verticies(i + 4), verticies(i + 5))
                    If Not vertexToIndex.TryGetValue(vertex, index) Then
                        index = vertexIndex
                        vertexToIndex.Add(vertex, index)
                        vertexCollection.Add(vertex)
                        vertexIndex += 1
                    End If
                    indexToIndex.Add(oldIndex, index)
                    oldIndex += 1
                Next

                SetVertexCount(vertexCollection.Count)
                SetNormalCount(vertexCollection.Count)
                IndexByteSize = GetIndexByteSize(VertexCount)
                FaceIndexByteSize = GetFaceIndexByteSize(FaceCount)
                valueSize = TriangleCount * 3 * IndexByteSize
                valueSize += VertexCount * 18
                valueSize += FaceCount * IndexByteSize
                MyBase.DataCubeByteCollection = ChunkedMemoryStream.CreateChunkedMemoryStream(valueSize)
                s = New ChunkedMemoryStream(MyBase.DataCubeByteCollection)

                For i = 0 To (TriangleCount - 1) * 3 Step 3
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i)))
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i + 1)))
                    WriteIndexValue(s, IndexByteSize, indexToIndex(triangleIndicies(i + 2)))
                Next

                For Each vertex In vertexCollection
                    s.WriteSingle(vertex.X)
                    s.WriteSingle(vertex.Y)
                    s.WriteSingle(vertex.Z)
                    If IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        s.WriteInt16(CShort(vertex.Xn * 10000))
                        s.WriteInt16(CShort(vertex.Yn * 10000))
                        s.WriteInt16(CShort(vertex.Zn * 10000))
                    Else
                        s.WriteInt16(InvalidNormalMarker)
                        s.WriteInt16(0)
                        s.WriteInt16(0)
                    End If
                Next

                For i = 0 To FaceCount - 1
                    WriteIndexValue(s, FaceIndexByteSize, faceIndicies(i))
                Next
            End If

            Compress(s, CType(StorageTarget, BufferTarget))
            s = Nothing
            vertexToIndex = Nothing
            indexToIndex = Nothing
            vertexCollection = Nothing
        End Sub

#End Region

#Region "Helpers"

        ''' <summary>
        ''' Scales a normal component to fixed point with four decimal places. Example: -0.5 becomes
        ''' -5000.
        ''' </summary>
        Private Function EncodeNormalComponent(ByVal x As Single) As Int16
            Return CType(x * 10000, Int16)
        End Function

        ''' <summary>
        ''' Reverses the scaling. Example: 7071 becomes 0.7071.
        ''' </summary>
        Private Function DecodeNormalComponent(ByVal x As Int16) As Single
            Return CSng(x / 10000)
        End Function

        ''' <summary>
        ''' Rejects NaN components, the zero vector, and any component outside -1..1. This range
        ''' keeps the ×10000 encoding within the Int16 range. The length of the vector is not
        ''' checked, so (1,1,1) passes.
        ''' </summary>
        Private Function IsValidNormal(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Boolean
            If Single.IsNaN(x) OrElse
               Single.IsNaN(y) OrElse
               Single.IsNaN(z) OrElse
               (x = 0 AndAlso
                y = 0 AndAlso
                z = 0) OrElse
               x > 1 OrElse
               y > 1 OrElse
               z > 1 OrElse
               x < -1 OrElse
               y < -1 OrElse
               z < -1 Then
                Return False
            End If
            Return True
        End Function

#End Region

#Region "Dump Outer"

        ''' <summary>
        ''' Rebuilds triangles by random access. For each index it remembers the current position in
        ''' the index block, seeks to the vertex record, reads x, y, z and seeks back. The triangles
        ''' come back in the order they were written.
        ''' </summary>
        Friend Overrides Function ReadTriangles() As Triangle3DCollection
            Dim triangleCollection As Triangle3DCollection = New Triangle3DCollection(TriangleCount)
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)
            ' The vertex block starts right after the index block. Example: 10 triangles with a
            ' 2-byte index width give a start at byte 60.
            Dim vertexStart As Int32 = TriangleCount * 3 * IndexByteSize
            Dim vertexSize As Int32
            ' The record stride depends on which layout was written. With normals, the 6 normal
            ' bytes after x, y, z are skipped by moving to the next record.
            If VerticiesHaveNormals Then
                vertexSize = 18
            Else
                vertexSize = VertexByteSize
            End If
            Dim offset As Int32
            Dim position As Int64
            Dim vertex1 As Vertex3D
            Dim vertex2 As Vertex3D
            Dim vertex3 As Vertex3D
            Dim triangle As Triangle3D

            For i As Int32 = 1 To TriangleCount
                ' Example: index 5 with 18-byte records and vertexStart 60 leads to a seek to byte
                ' 150.
                offset = ReadIndexValue(stream, IndexByteSize) * vertexSize
                position = stream.Position
                stream.Seek(vertexStart + offset, SeekOrigin.Begin)
                vertex1 = New Vertex3D(stream.ReadSingle(), stream.ReadSingle(), stream.ReadSingle())
                ' Returning to the saved position is what allows the next ReadIndexValue to take
                ' the next index instead of reading vertex bytes.
                stream.Seek(position, SeekOrigin.Begin)

                offset = ReadIndexValue(stream, IndexByteSize) * vertexSize
                position = stream.Position
                stream.Seek(vertexStart + offset, SeekOrigin.Begin)
                vertex2 = New Vertex3D(stream.ReadSingle(), stream.ReadSingle(), stream.ReadSingle())
                stream.Seek(position, SeekOrigin.Begin)

                offset = ReadIndexValue(stream, IndexByteSize) * vertexSize
                position = stream.Position
                stream.Seek(vertexStart + offset, SeekOrigin.Begin)
                vertex3 = New Vertex3D(stream.ReadSingle(), stream.ReadSingle(), stream.ReadSingle())
                stream.Seek(position, SeekOrigin.Begin)

                triangle = New Triangle3D(vertex1, vertex2, vertex3)
                triangleCollection.Add(triangle)
            Next i
            Return triangleCollection
        End Function

        ''' <summary>
        ''' Like ReadTriangles, but always uses the 18-byte stride and decodes the three Int16
        ''' normal components by dividing by 10000. A vertex stored with InvalidNormalMarker comes
        ''' back with that marker value scaled down and with y and z set to 0.
        ''' </summary>
        Friend Overrides Function ReadTrianglesWithNormals() As Triangle3DWithNormalsCollection
            Dim triangleCollection As Triangle3DWithNormalsCollection = New Triangle3DWithNormalsCollection(TriangleCount)
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)
            Dim vertexStart As Int32 = TriangleCount * 3 * IndexByteSize
            Dim vertexSize As Int32 = 18
            Dim offset As Int32
            Dim position As Int64
            Dim vertex3DWithNormal As Vertex3DWithNormal
            Dim vertex3DWithNormal2 As Vertex3DWithNormal
            Dim vertex3DWithNormal3 As Vertex3DWithNormal
            Dim triangle As Triangle3DWithNormals

            For i As Int32 = 1 To TriangleCount
                offset = ReadIndexValue(stream, IndexByteSize) * vertexSize
                position = stream.Position
                stream.Seek(vertexStart + offset, SeekOrigin.Begin)
                ' The arguments are evaluated from left to right, so the reads match the stored
                ' order x, y, z, nx, ny, nz.
                vertex3DWithNormal = New Vertex3DWithNormal(stream.ReadSingle(), stream.ReadSingle(), stream.ReadSingle(), CType(stream.ReadInt16() / 10000, Single), CType(stream.ReadInt16() / 10000, Single), CType(stream.ReadInt16() / 10000, Single))
                stream.Seek(position, SeekOrigin.Begin)

                offset = ReadIndexValue(stream, IndexByteSize) * vertexSize
                position = stream.Position
                stream.Seek(vertexStart + offset, SeekOrigin.Begin)
                vertex3DWithNormal2 = New Vertex3DWithNormal(stream.ReadSingle(), stream.ReadSingle(), stream.ReadSingle(), CType(stream.ReadInt16() / 10000, Single), CType(stream.ReadInt16() / 10000, Single), CType(stream.ReadInt16() / 10000, Single))
                stream.Seek(position, SeekOrigin.Begin)

                offset = ReadIndexValue(stream, IndexByteSize) * vertexSize
                position = stream.Position
                stream.Seek(vertexStart + offset, SeekOrigin.Begin)
                vertex3DWithNormal3 = New Vertex3DWithNormal(stream.ReadSingle(), stream.ReadSingle(), stream.ReadSingle(), CType(stream.ReadInt16() / 10000, Single), CType(stream.ReadInt16() / 10000, Single), CType(stream.ReadInt16() / 10000, Single))
                stream.Seek(position, SeekOrigin.Begin)

                triangle = New Triangle3DWithNormals(vertex3DWithNormal, vertex3DWithNormal2, vertex3DWithNormal3)
                triangleCollection.Add(triangle)
            Next
            Return triangleCollection
        End Function

#End Region

#Region "Dump Inner"

        ''' <summary>
        ''' Reads the stream sequentially into caller-supplied arrays. triangleIndicies needs
        ''' TriangleCount*3 slots and verticies needs VertexCount*3 slots. When the records carry
        ''' normals, the normals are read and discarded, so only positions are returned.
        ''' </summary>
        Friend Sub ReadVertexData(ByRef numVertices As Int32, ByVal verticies() As Single, ByVal triangleIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            Dim offset As Int32
            numVertices = VertexCount
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            For i = 0 To TriangleCount * 3 - 1
                triangleIndicies(i) = ReadIndexValue(stream, IndexByteSize)
            Next

            ' Positions are packed three per vertex into verticies while the reading steps through
            ' 18-byte records.
            If VerticiesHaveNormals Then
                offset = 0
                For i = 1 To VertexCount
                    verticies(offset) = stream.ReadSingle()
                    offset += 1
                    verticies(offset) = stream.ReadSingle()
                    offset += 1
                    verticies(offset) = stream.ReadSingle()
                    offset += 1
                    ' These reads only move the stream past the 6 normal bytes, which keeps the
                    ' next read aligned on the next record.
                    stream.ReadInt16()
                    stream.ReadInt16()
                    stream.ReadInt16()
                Next
            Else
                For i = 0 To VertexCount * 3 - 1
                    verticies(i) = stream.ReadSingle()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reads each vertex record as three Singles plus three Int16 components, which is the
        ''' normal-bearing layout. Positions and decoded normals go into separate arrays, each
        ''' needing VertexCount*3 slots, and entries with the same index belong to the same vertex.
        ''' </summary>
        Friend Sub ReadNormalizedVertices(ByRef numVertices As Int32, ByVal verticies() As Single, ByVal normals() As Single, ByVal triangleIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            numVertices = VertexCount
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            For i = 0 To TriangleCount * 3 - 1
                triangleIndicies(i) = ReadIndexValue(stream, IndexByteSize)
            Next

            For i = 0 To VertexCount * 3 - 1 Step 3
                verticies(i) = stream.ReadSingle()
                verticies(i + 1) = stream.ReadSingle()
                verticies(i + 2) = stream.ReadSingle()
                normals(i) = CSng(stream.ReadInt16() / 10000)
                normals(i + 1) = CSng(stream.ReadInt16() / 10000)
                normals(i + 2) = CSng(stream.ReadInt16() / 10000)
            Next
        End Sub

        ''' <summary>
        ''' Reads the normal-bearing layout into one interleaved array of six Singles per vertex (x,
        ''' y, z, nx, ny, nz), so verticies needs VertexCount*6 slots. This is the same shape that
        ''' WriteIndexedVerticesWithNormals accepts.
        ''' </summary>
        Friend Sub ReadVertexPositions(ByRef numVertices As Int32, ByVal verticies() As Single, ByVal triangleIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            numVertices = VertexCount
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            For i = 0 To TriangleCount * 3 - 1
                triangleIndicies(i) = ReadIndexValue(stream, IndexByteSize)
            Next

            For i = 0 To VertexCount * 6 - 1 Step 6
                verticies(i) = stream.ReadSingle()
                verticies(i + 1) = stream.ReadSingle()
                verticies(i + 2) = stream.ReadSingle()
                verticies(i + 3) = CSng(stream.ReadInt16() / 10000)
                verticies(i + 4) = CSng(stream.ReadInt16() / 10000)
                verticies(i + 5) = CSng(stream.ReadInt16() / 10000)
            Next
        End Sub

        ''' <summary>
        ''' Reads all three sections in order: indices, positions (dropping normals when they are
        ''' present), and finally FaceCount face indices at their own width. faceIndicies needs
        ''' FaceCount slots.
        ''' </summary>
        Friend Sub ReadMeshArrays(ByRef numVertices As Int32, ByRef numFaces As Int32, ByVal verticies() As Single, ByVal triangleIndicies() As Int32, ByVal faceIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            Dim offset As Int32
            numVertices = VertexCount
            numFaces = FaceCount
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            For i = 0 To TriangleCount * 3 - 1
                triangleIndicies(i) = ReadIndexValue(stream, IndexByteSize)
            Next

            If VerticiesHaveNormals Then
                offset = 0
                For i = 1 To VertexCount
                    verticies(offset) = stream.ReadSingle()
                    offset += 1
                    verticies(offset) = stream.ReadSingle()
                    offset += 1
                    verticies(offset) = stream.ReadSingle()
                    offset += 1
                    stream.ReadInt16()
                    stream.ReadInt16()
                    stream.ReadInt16()
                Next
            Else
                For i = 0 To VertexCount * 3 - 1
                    verticies(i) = stream.ReadSingle()
                Next
            End If

            ' The face block is reached only after every index and vertex byte has been read, so
            ' the preceding loops must consume exactly the stored sizes.
            For i = 0 To FaceCount - 1
                faceIndicies(i) = ReadIndexValue(stream, FaceIndexByteSize)
            Next
        End Sub

        ''' <summary>
        ''' Like ReadMeshArrays, but it expects the normal-bearing records and returns them
        ''' interleaved as six Singles per vertex.
        ''' </summary>
        Friend Sub ReadMeshArraysWithNormals(ByRef numVertices As Int32, ByRef numFaces As Int32, ByVal verticies() As Single, ByVal triangleIndicies() As Int32, ByVal faceIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            numVertices = VertexCount
            numFaces = FaceCount
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            For i = 0 To TriangleCount * 3 - 1
                triangleIndicies(i) = ReadIndexValue(stream, IndexByteSize)
            Next

            For i = 0 To VertexCount * 6 - 1 Step 6
                verticies(i) = stream.ReadSingle()
                verticies(i + 1) = stream.ReadSingle()
                verticies(i + 2) = stream.ReadSingle()
                verticies(i + 3) = CSng(stream.ReadInt16() / 10000)
                verticies(i + 4) = CSng(stream.ReadInt16() / 10000)
                verticies(i + 5) = CSng(stream.ReadInt16() / 10000)
            Next

            For i = 0 To FaceCount - 1
                faceIndicies(i) = ReadIndexValue(stream, FaceIndexByteSize)
            Next
        End Sub

        ''' <summary>
        ''' Like ReadMeshArraysWithNormals, but positions and decoded normals are split into two
        ''' arrays of VertexCount*3, and the face indices come last.
        ''' </summary>
        Friend Sub ReadIndexedArrays(ByRef numVertices As Int32, ByRef numFaces As Int32, ByVal verticies() As Single, ByVal normals() As Single, ByVal triangleIndicies() As Int32, ByVal faceIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            numVertices = VertexCount
            numFaces = FaceCount
            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            For i = 0 To TriangleCount * 3 - 1
                triangleIndicies(i) = ReadIndexValue(stream, IndexByteSize)
            Next

            For i = 0 To VertexCount * 3 - 1 Step 3
                verticies(i) = stream.ReadSingle()
                verticies(i + 1) = stream.ReadSingle()
                verticies(i + 2) = stream.ReadSingle()
                normals(i) = CSng(stream.ReadInt16() / 10000)
                normals(i + 1) = CSng(stream.ReadInt16() / 10000)
                normals(i + 2) = CSng(stream.ReadInt16() / 10000)
            Next

            For i = 0 To FaceCount - 1
                faceIndicies(i) = ReadIndexValue(stream, FaceIndexByteSize)
            Next
        End Sub

        ''' <summary>
        ''' Returns only the face indices. The stream is read sequentially, so the index block and
        ''' the vertex block are read and thrown away to reach the face block.
        ''' </summary>
        Friend Sub ReadIndexBuffer(ByRef numFaces As Int32, ByVal faceIndicies() As Int32)
            Dim i As Int32 '      loop-counter
            Dim index As Int32
            Dim value As Single
            numFaces = FaceCount
            ' When there are no faces, the method returns without touching the stream or
            ' faceIndicies.
            If numFaces = 0 Then Exit Sub

            Dim stream As ChunkedMemoryStream = CType(GetStream(CType(StorageTarget, BufferTarget), DataCubeByteCollection), ChunkedMemoryStream)
            stream.Seek(0, SeekOrigin.Begin)

            index = 0
            For i = 0 To TriangleCount * 3 - 1
                index = ReadIndexValue(stream, IndexByteSize)
            Next

            value = 0
            ' Skips the vertex block as 18-byte records: three Singles plus three Int16 values per
            ' vertex.
            For i = 0 To VertexCount * 6 - 1 Step 6
                value = stream.ReadSingle()
                value = stream.ReadSingle()
                value = stream.ReadSingle()
                value = CSng(stream.ReadInt16() / 10000)
                value = CSng(stream.ReadInt16() / 10000)
                value = CSng(stream.ReadInt16() / 10000)
            Next

            For i = 0 To FaceCount - 1
                faceIndicies(i) = ReadIndexValue(stream, FaceIndexByteSize)
            Next
        End Sub

#End Region

#Region "General"

        ''' <summary>
        ''' Releases the storage target and marks the instance as disposed. Later calls find
        ''' isDisposed set and do nothing.
        ''' </summary>
        Friend Overrides Sub Close()
            If Not Me.isDisposed Then
                Me.StorageTarget = Nothing
                Me.isDisposed = True
            End If
        End Sub

#End Region

    End Class

End Namespace
