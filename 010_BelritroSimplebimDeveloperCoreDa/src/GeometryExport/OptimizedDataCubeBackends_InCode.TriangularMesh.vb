' Converts triangle meshes into one packed byte block and reads them back. Each write method
' builds a buffer with the triangle vertex indices first, each taking as many bytes as the numeric
' value of m_IndexFormat. The vertex records follow, 24 bytes (x, y, z doubles) or 48 bytes
' (position then normal), and the submesh and mixed variants add a trailing run of submesh
' indices. Vertices are merged by value when the input lists one vertex per triangle corner and
' copied as given otherwise. Every write ends in StoreStream and records counts and widths through
' base-class setters; the readers walk the same layout, so they depend on the state the last write
' left.
Imports Belritro.Simplebim.Developer.Core.DataCube
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

#End Region

Namespace Global.GeometryExport

    ''' <summary>
    ''' Holds one mesh at a time. Each write replaces m_Data and the counts kept by the base class,
    ''' so reading back only reflects the most recent write. Writers and readers both place the
    ''' vertex block at triangle count × 3 × index width bytes. The triangle count, index width and
    ''' normal flag must therefore stay exactly as the write left them.
    ''' </summary>
    Friend NotInheritable Class IndexedMeshSerializer

        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        ' The state the members below use (declared nowhere in the first commit): the stored bytes, their index widths and layout flag.
        Private m_Data As Object
        Private m_Source As Object
        ''' <summary>
        ''' Its numeric value is used as bytes per triangle vertex index in every size and offset
        ''' calculation. Each write picks it again from the final vertex count, so it must be set
        ''' before the buffer size is computed.
        ''' </summary>
        Private m_IndexFormat As MeshEncoding.ElementKind
        ''' <summary>
        ''' Width used only for the trailing submesh indices. The submesh and mixed writes choose it
        ''' from the submesh index count, and the readers read those indices back with it. The plain
        ''' triangle writes leave it at its previous value.
        ''' </summary>
        Private m_SubmeshIndexFormat As MeshEncoding.ElementKind
        ''' <summary>
        ''' Tells whether the stored vertex records are 48 bytes with a normal or 24 bytes without.
        ''' Every write sets it before building the data, and the readers that branch on HasNormals
        ''' pick the record size from it.
        ''' </summary>
        Private m_HasNormals As Boolean
        ''' <summary>
        ''' Set by the first Close so that later calls return at once.
        ''' </summary>
        Private m_Closed As Boolean

#Region "Methods"

        ''' <summary>
        ''' False until a normal-carrying write has run, because Boolean fields start False. It
        ''' reflects only the latest write, not any earlier mesh.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function HasNormals() As Boolean

            Return m_HasNormals

        End Function

        ''' <summary>
        ''' Merges the corners of an enumerated triangle list into distinct vertices, then stores
        ''' the indices and 24-byte positions. The enumerable is walked twice, once to assign ids
        ''' and once to write indices. It must yield the same triangles in the same order both
        ''' times. The stored triangle count comes from the first walk.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Integer)
            m_HasNormals = False

            ' Starts at zero by default and always equals the number of distinct vertices recorded
            ' so far, so it is the id the next new vertex receives.
            Dim index As Integer
            Dim triangle As Triangle3D
            Dim vertex As Vertex3D

            ' Maps each distinct vertex to its id. The list beside it keeps the same vertices in
            ' id order, which is the order they are written in. The vertex with id k therefore
            ' lands at byte k × 24 of the vertex block, the offset ReadTriangles computes.
            Dim vertexIds As New Dictionary(Of Vertex3D, Integer)()
            Dim vertices As New List(Of Vertex3D)

            ' Reset before counting because the base class still holds the triangle count of the
            ' previous write.
            SetTriangleCount(0)

            For Each triangle In triangles
                IncrementTriangleCount()

                ' Example: triangles (A, B, C) and (B, C, D) give A = 0, B = 1, C = 2 and D = 3,
                ' so four vertices are stored instead of six corners.
                If Not vertexIds.ContainsKey(triangle.Vertex1) Then
                    vertexIds.Add(triangle.Vertex1, index)
                    vertices.Add(triangle.Vertex1)
                    index += 1
                End If

                If Not vertexIds.ContainsKey(triangle.Vertex2) Then
                    vertexIds.Add(triangle.Vertex2, index)
                    vertices.Add(triangle.Vertex2)
                    index += 1
                End If

                If Not vertexIds.ContainsKey(triangle.Vertex3) Then
                    vertexIds.Add(triangle.Vertex3, index)
                    vertices.Add(triangle.Vertex3)
                    index += 1
                End If
            Next

            ' The width can only be chosen once the distinct vertex count is known. It must come
            ' before the size calculation, which multiplies by it.
            m_IndexFormat = ParseEnumValue(vertexIds.Count, m_IndexFormat)

            Dim size As Integer = GetTriangleCount() * 3 * m_IndexFormat   ' Length of triangles
            SetVertexCount(vertexIds.Count)    ' Length of vertices

            ' 24 bytes per vertex is three 8-byte doubles. For the two-triangle example, with
            ' m_IndexFormat at value 2, this is 2 × 3 × 2 = 12 index bytes plus 4 × 24 = 96 vertex
            ' bytes, 108 in total.
            size += GetVertexCount() * 24

            Dim stream As ContiguousMemoryStream =
                New ContiguousMemoryStream(size)

            ' Second pass: the first pass added every corner to vertexIds, so these lookups cannot
            ' miss as long as the enumeration repeats the same triangles.
            For Each triangle In triangles
                WriteValue(stream, m_IndexFormat, vertexIds.Item(triangle.Vertex1))
                WriteValue(stream, m_IndexFormat, vertexIds.Item(triangle.Vertex2))
                WriteValue(stream, m_IndexFormat, vertexIds.Item(triangle.Vertex3))
            Next

            ' Vertices follow all the indices and hold positions only. This matches the 24-byte
            ' record the readers assume when HasNormals is False.
            For Each vertex In vertices
                stream.WriteDouble(vertex.X)
                stream.WriteDouble(vertex.Y)
                stream.WriteDouble(vertex.Z)
            Next

            ' Replaces whatever m_Data held from an earlier write.
            StoreStream(stream)
            stream = Nothing

            vertexIds = Nothing
            vertices = Nothing
        End Sub

        ''' <summary>
        ''' Same two-pass merge as WriteTriangles, but vertices carry a normal and records are 48
        ''' bytes. The normal is part of the dictionary key, so two corners at one position with
        ''' unequal normals become two stored vertices. Normals are written as given, without the
        ''' IsValidNormal substitution the indexed writers apply.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal count As Integer)
            ' Set before anything is written so that later reads choose the 48-byte record.
            m_HasNormals = True

            Dim index As Integer
            Dim triangle As Triangle3DWithNormals
            Dim vertex As Vertex3DWithNormal

            Dim vertexIds As New Dictionary(Of Vertex3DWithNormal, Integer)()
            Dim vertices As New List(Of Vertex3DWithNormal)

            SetTriangleCount(0)

            For Each triangle In triangles
                IncrementTriangleCount()

                If Not vertexIds.ContainsKey(triangle.Vertex1) Then
                    vertexIds.Add(triangle.Vertex1, index)
                    vertices.Add(triangle.Vertex1)
                    index += 1
                End If

                If Not vertexIds.ContainsKey(triangle.Vertex2) Then
                    vertexIds.Add(triangle.Vertex2, index)
                    vertices.Add(triangle.Vertex2)
                    index += 1
                End If

                If Not vertexIds.ContainsKey(triangle.Vertex3) Then
                    vertexIds.Add(triangle.Vertex3, index)
                    vertices.Add(triangle.Vertex3)
                    index += 1
                End If
            Next

            m_IndexFormat = ParseEnumValue(vertexIds.Count, m_IndexFormat)

            Dim size As Integer = GetTriangleCount() * 3 * m_IndexFormat   ' Length of triangles
            SetVertexCount(vertices.Count)    ' Length of vertices
            ' Both counts receive the same distinct-vertex total because each stored position
            ' carries exactly one normal.
            SetUniqueVertexCount(vertices.Count)    ' Length of normals

            ' 48 bytes per vertex: six doubles, the position followed by the normal.
            size += GetVertexCount() * 48

            Dim stream As ContiguousMemoryStream =
                New ContiguousMemoryStream(size)

            For Each triangle In triangles
                WriteValue(stream, m_IndexFormat, vertexIds.Item(triangle.Vertex1))
                WriteValue(stream, m_IndexFormat, vertexIds.Item(triangle.Vertex2))
                WriteValue(stream, m_IndexFormat, vertexIds.Item(triangle.Vertex3))
            Next

            For Each vertex In vertices
                stream.WriteDouble(vertex.X)
                stream.WriteDouble(vertex.Y)
                stream.WriteDouble(vertex.Z)

                stream.WriteDouble(vertex.Xn)
                stream.WriteDouble(vertex.Yn)
                stream.WriteDouble(vertex.Zn)
            Next

            StoreStream(stream)
            stream = Nothing

            vertexIds = Nothing
            vertices = Nothing
        End Sub

        ''' <summary>
        ''' Stores an indexed mesh given as packed x, y, z doubles plus three indices per triangle.
        ''' When vertexCount equals triangleCount × 3, each corner is taken to have its own vertex
        ''' and the vertices are merged by value. Otherwise both arrays are copied as given.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedTriangles(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)

            Dim i As Integer
            Dim vertex As Vertex3D

            Dim vertexIds As Dictionary(Of Vertex3D, Integer)
            Dim indexMap As Dictionary(Of Integer, Integer)
            Dim uniqueVertices As List(Of Vertex3D)
            Dim inputIndex As Integer
            Dim uniqueIndex As Integer
            Dim vertexId As Integer
            Dim size As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastCoordinate As Integer
            Dim lastIndex As Integer
            Dim lastValue As Integer

            m_HasNormals = False

            SetTriangleCount(triangleCount)

            ' Example: 2 triangles over 4 shared vertices give 4 ≠ 6, so the copying branch runs.
            ' 2 triangles with 6 corner vertices take the merging branch. Six truly distinct
            ' vertices still go through merging and simply produce no reduction.
            If vertexCount <> triangleCount * 3 Then
                SetVertexCount(vertexCount)

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat   ' Length of triangles
                size += GetVertexCount() * 24                  ' Length of vertices

                stream = New ContiguousMemoryStream(size)

                lastIndex = GetTriangleCount() * 3 - 1  ' Length of the triangle vertex ID array

                For i = 0 To lastIndex
                    ' Indices are written as given, without a range check. They must refer to the
                    ' copied vertices and fit the chosen width.
                    WriteValue(stream, m_IndexFormat, vertexIndices(i))
                Next

                lastValue = GetVertexCount() * 3 - 1  ' Length of the model vertex array

                For i = 0 To lastValue
                    ' Copies vertexCount × 3 doubles straight across in the caller's vertex order,
                    ' so the indices written above stay valid.
                    WriteDoubleTo(stream, vertices(i))
                Next

            Else
                vertexIds = New Dictionary(Of Vertex3D, Integer)()
                uniqueVertices = New List(Of Vertex3D)

                ' Maps a position in the input vertex list (0 to vertexCount − 1) to its merged
                ' id. It is sized up front because every input vertex gets exactly one entry.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)

                inputIndex = 0
                uniqueIndex = 0

                ' Array index of the x value of the last vertex. vertexCount 6 gives 15, so i
                ' takes 0, 3, …, 15. A vertexCount of 0 gives −3 and the loop does not run.
                lastCoordinate = (vertexCount - 1) * 3

                For i = 0 To lastCoordinate Step 3
                    vertex =
                        New Vertex3D(
                        vertices(i),
                        vertices(i + 1),
                        vertices(i + 2)
                        )

                    ' Equal coordinates reuse the first id. Only the first occurrence is appended,
                    ' so uniqueVertices stays in id order and matches the ids in vertexIds.
                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    ' Recorded for every input vertex, duplicates included, so each index the
                    ' caller can pass has a translation.
                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' The stored vertex count is the merged count. The width and buffer size below are
                ' based on it.
                SetVertexCount(GetVertexListCount(uniqueVertices)) ' Length of vertices

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat   ' Length of triangles
                size += GetVertexCount() * 24

                stream = New ContiguousMemoryStream(size)

                lastIndex = GetTriangleCount() * 3 - 1  ' Length of the triangle vertex ID array

                For i = 0 To lastIndex
                    ' Translates the caller's index into the merged id. An index with no entry,
                    ' such as a negative one or one at or above vertexCount, makes Item throw
                    ' KeyNotFoundException before StoreStream runs.
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i)))
                Next

                For Each vertex In uniqueVertices
                    WriteDoubleTo(stream, vertex.X)
                    WriteDoubleTo(stream, vertex.Y)
                    WriteDoubleTo(stream, vertex.Z)
                Next
            End If

            ' Both branches meet here. m_Data is replaced only after the whole buffer is built,
            ' though the counts and width set above have already changed by then.
            StoreStream(stream)

            stream = Nothing

            ' Clearing these locals only drops references before returning; the stored result does
            ' not depend on it.
            vertexIds = Nothing
            indexMap = Nothing

            uniqueVertices = Nothing
        End Sub

        ''' <summary>
        ''' Like WriteIndexedTriangles, but each input vertex is six doubles: position, then normal.
        ''' The copying branch also drops triangles that name a vertex past the end. Both branches
        ''' store any normal rejected by IsValidNormal as (1, 0, 0).
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedTrianglesWithNormals(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)

            Dim i As Integer
            Dim vertex As Vertex3DWithNormal

            Dim vertexIds As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim indexMap As Dictionary(Of Integer, Integer)
            Dim uniqueVertices As List(Of Vertex3DWithNormal)
            Dim inputIndex As Integer
            Dim uniqueIndex As Integer
            Dim vertexId As Integer
            Dim indexSize As Integer
            Dim size As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastCoordinate As Integer
            Dim lastIndex As Integer
            Dim lastVertexId As Integer
            Dim validTriangleCount As Integer
            Dim lastValue As Integer

            m_HasNormals = True

            SetTriangleCount(triangleCount)

            ' Same branch rule as WriteIndexedTriangles: input is merged only when it lists
            ' exactly three vertices per triangle.
            If vertexCount <> triangleCount * 3 Then
                SetVertexCount(vertexCount)

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                ' Bytes for one triangle's three indices. The buffer is sized for every input
                ' triangle, so dropping some below writes fewer bytes than reserved. When the
                ' stream's capacity then exceeds its length, StoreStream keeps only the written
                ' bytes.
                indexSize = 3 * m_IndexFormat
                size = GetTriangleCount() * indexSize  ' Length of triangles
                size += GetVertexCount() * 48          ' Length of vertices and normals

                stream = New ContiguousMemoryStream(size)

                ' Highest id a triangle may use. Only values above it drop a triangle; the check
                ' does not look at negative values.
                lastVertexId = GetVertexCount() - 1
                validTriangleCount = GetTriangleCount()

                ' Triangles referencing a vertex that does not exist are left out
                lastIndex = GetTriangleCount() * 3 - 1

                ' Example: vertexCount 4 gives lastVertexId 3. For triangles (0, 1, 2) and (1, 2,
                ' 4), only the first is kept, so validTriangleCount goes from 2 to 1.
                For i = 0 To lastIndex Step 3
                    If vertexIndices(i) > lastVertexId OrElse
                       vertexIndices(i + 1) > lastVertexId OrElse
                       vertexIndices(i + 2) > lastVertexId Then
                        validTriangleCount -= 1
                    Else
                        WriteValue(stream, m_IndexFormat, vertexIndices(i))
                        WriteValue(stream, m_IndexFormat, vertexIndices(i + 1))
                        WriteValue(stream, m_IndexFormat, vertexIndices(i + 2))
                    End If
                Next

                ' The stored count must equal the triples actually written, because readers place
                ' the vertex block at triangleCount × 3 × width bytes. Keeping the input count
                ' would shift every vertex read.
                SetTriangleCount(validTriangleCount)

                ' Six doubles per input vertex. Records stay in input order, so the kept indices
                ' still point at the right records.
                lastValue = GetVertexCount() * 6 - 1

                For i = 0 To lastValue Step 6
                    WriteDoubleTo(stream, vertices(i))
                    WriteDoubleTo(stream, vertices(i + 1))
                    WriteDoubleTo(stream, vertices(i + 2))

                    ' A normal containing NaN, a component outside −1 to 1, or all zeros is stored
                    ' as (1, 0, 0). The position is kept either way, so every record stays 48
                    ' bytes.
                    If IsValidNormal(vertices(i + 3), vertices(i + 4), vertices(i + 5)) Then
                        WriteDoubleTo(stream, vertices(i + 3))
                        WriteDoubleTo(stream, vertices(i + 4))
                        WriteDoubleTo(stream, vertices(i + 5))
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next

            Else
                vertexIds = New Dictionary(Of Vertex3DWithNormal, Integer)()
                uniqueVertices = New List(Of Vertex3DWithNormal)

                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)

                inputIndex = 0
                uniqueIndex = 0

                ' Step is 6 here: vertexCount 6 gives 30, so i takes 0, 6, …, 30.
                lastCoordinate = (vertexCount - 1) * 6

                For i = 0 To lastCoordinate Step 6
                    vertex =
                        New Vertex3DWithNormal(
                        vertices(i),
                        vertices(i + 1),
                        vertices(i + 2),
                        vertices(i + 3),
                        vertices(i + 4),
                        vertices(i + 5)
                        )

                    ' The key includes the normal, so two corners at one position with different
                    ' normals become two stored vertices.
                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' Vertex and unique vertex counts both receive the merged total, since each merged
                ' record carries its own normal.
                SetVertexCount(GetNormalListCount(uniqueVertices)) ' Length of vertices
                SetUniqueVertexCount(GetNormalListCount(uniqueVertices)) ' Length of normals

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat  ' Length of triangles
                size += GetVertexCount() * 48

                stream = New ContiguousMemoryStream(size)

                ' Array index of the first index of the last triangle, stepping by 3.
                ' triangleCount 2 gives 3, so i takes 0 and 3; triangleCount 0 gives −3 and
                ' nothing is written. Unlike the copying branch, there is no drop check here, so
                ' an unknown index throws.
                lastIndex = (GetTriangleCount() - 1) * 3

                For i = 0 To lastIndex Step 3
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i)))
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i + 1)))
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i + 2)))
                Next

                For Each vertex In uniqueVertices
                    WriteDoubleTo(stream, vertex.X)
                    WriteDoubleTo(stream, vertex.Y)
                    WriteDoubleTo(stream, vertex.Z)

                    ' Validation happens only on output. Two input vertices that differ only in
                    ' invalid normals keep separate ids, even though both are stored with (1, 0,
                    ' 0).
                    If IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        WriteDoubleTo(stream, vertex.Xn)
                        WriteDoubleTo(stream, vertex.Yn)
                        WriteDoubleTo(stream, vertex.Zn)
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next
            End If

            StoreStream(stream)

            stream = Nothing

            vertexIds = Nothing
            indexMap = Nothing

            uniqueVertices = Nothing
        End Sub

        ''' <summary>
        ''' Stores triangles and vertices as WriteIndexedTriangles does, then appends
        ''' submeshIndexCount submesh index values after the vertex block. Those values are written
        ''' with m_SubmeshIndexFormat.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedSubmesh(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer)

            Dim i As Integer
            Dim vertex As Vertex3D
            Dim vertexIds As Dictionary(Of Vertex3D, Integer)
            Dim indexMap As Dictionary(Of Integer, Integer)
            Dim uniqueVertices As List(Of Vertex3D)
            Dim inputIndex As Integer
            Dim uniqueIndex As Integer
            Dim vertexId As Integer
            Dim size As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastCoordinate As Integer
            Dim lastIndex As Integer
            Dim lastValue As Integer
            Dim lastSubmeshIndex As Integer

            m_HasNormals = False

            SetTriangleCount(triangleCount)
            ' The submesh index count is kept through SetSkippedCount, and both this method and
            ' the readers get it back with GetSkippedCount.
            SetSkippedCount(submeshIndexCount)

            If vertexCount <> triangleCount * 3 Then
                SetVertexCount(vertexCount) ' Length of vertices

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                ' The submesh width is chosen from the submesh count and the previous width,
                ' separately from the triangle index width.
                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat   ' Length of triangles
                size += GetVertexCount() * 24
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastIndex = GetTriangleCount() * 3 - 1  ' Length of the triangle vertex ID array

                For i = 0 To lastIndex
                    WriteValue(stream, m_IndexFormat, vertexIndices(i))
                Next

                lastValue = GetVertexCount() * 3 - 1  ' Length of the model vertex array

                For i = 0 To lastValue
                    WriteDoubleTo(stream, vertices(i))
                Next

            Else
                vertexIds = New Dictionary(Of Vertex3D, Integer)()
                uniqueVertices = New List(Of Vertex3D)

                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)

                inputIndex = 0
                uniqueIndex = 0

                lastCoordinate = (vertexCount - 1) * 3

                For i = 0 To lastCoordinate Step 3
                    vertex =
                        New Vertex3D(
                        vertices(i),
                        vertices(i + 1),
                        vertices(i + 2)
                        )

                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' On this branch the stored vertex count is the merged total, not the input
                ' vertexCount.
                SetVertexCount(GetVertexListCount(uniqueVertices)) ' Length of vertices

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat   ' Length of triangles
                size += GetVertexCount() * 24
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastIndex = GetTriangleCount() * 3 - 1  ' Length of the triangle vertex ID array

                For i = 0 To lastIndex
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i)))
                Next

                For Each vertex In uniqueVertices
                    WriteDoubleTo(stream, vertex.X)
                    WriteDoubleTo(stream, vertex.Y)
                    WriteDoubleTo(stream, vertex.Z)
                Next
            End If

            ' Submesh indices follow the vertex block in both branches and are written as given.
            ' On the merging branch they are not passed through indexMap.
            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex
                WriteValue(stream, m_SubmeshIndexFormat, submeshIndices(i))
            Next

            StoreStream(stream)

            stream = Nothing

            vertexIds = Nothing
            indexMap = Nothing

            uniqueVertices = Nothing
        End Sub

        ''' <summary>
        ''' Combines the normal handling of WriteIndexedTrianglesWithNormals with the trailing
        ''' submesh indices of WriteIndexedSubmesh. On the copying branch, out-of-range triangles
        ''' are dropped. On both branches, rejected normals become (1, 0, 0).
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedSubmeshWithNormals(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer)

            Dim i As Integer
            Dim vertex As Vertex3DWithNormal
            Dim vertexIds As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim indexMap As Dictionary(Of Integer, Integer)
            Dim uniqueVertices As List(Of Vertex3DWithNormal)
            Dim inputIndex As Integer
            Dim uniqueIndex As Integer
            Dim vertexId As Integer
            Dim indexSize As Integer
            Dim size As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastCoordinate As Integer
            Dim lastIndex As Integer
            Dim lastVertexId As Integer
            Dim validTriangleCount As Integer
            Dim lastValue As Integer
            Dim lastSubmeshIndex As Integer

            m_HasNormals = True

            SetTriangleCount(triangleCount)
            SetSkippedCount(submeshIndexCount)

            If vertexCount <> triangleCount * 3 Then
                SetVertexCount(vertexCount) ' Length of vertices

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                indexSize = 3 * m_IndexFormat
                size = GetTriangleCount() * indexSize  ' Length of triangles
                size += GetVertexCount() * 48
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastVertexId = GetVertexCount() - 1
                validTriangleCount = GetTriangleCount()

                ' Triangles referencing a vertex that does not exist are left out
                lastIndex = GetTriangleCount() * 3 - 1

                For i = 0 To lastIndex Step 3
                    If vertexIndices(i) > lastVertexId OrElse
                       vertexIndices(i + 1) > lastVertexId OrElse
                       vertexIndices(i + 2) > lastVertexId Then
                        validTriangleCount -= 1
                    Else
                        WriteValue(stream, m_IndexFormat, vertexIndices(i))
                        WriteValue(stream, m_IndexFormat, vertexIndices(i + 1))
                        WriteValue(stream, m_IndexFormat, vertexIndices(i + 2))
                    End If
                Next

                ' The corrected count is stored before the submesh indices are appended. Readers
                ' skip the index block by this count, so a mismatch would misplace both the
                ' vertices and the submesh indices.
                SetTriangleCount(validTriangleCount)

                lastValue = GetVertexCount() * 6 - 1

                For i = 0 To lastValue Step 6
                    WriteDoubleTo(stream, vertices(i))
                    WriteDoubleTo(stream, vertices(i + 1))
                    WriteDoubleTo(stream, vertices(i + 2))

                    If IsValidNormal(vertices(i + 3), vertices(i + 4), vertices(i + 5)) Then
                        WriteDoubleTo(stream, vertices(i + 3))
                        WriteDoubleTo(stream, vertices(i + 4))
                        WriteDoubleTo(stream, vertices(i + 5))
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next

            Else
                vertexIds = New Dictionary(Of Vertex3DWithNormal, Integer)()
                uniqueVertices = New List(Of Vertex3DWithNormal)

                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)

                inputIndex = 0
                uniqueIndex = 0

                lastCoordinate = (vertexCount - 1) * 6

                For i = 0 To lastCoordinate Step 6
                    vertex =
                        New Vertex3DWithNormal(
                        vertices(i),
                        vertices(i + 1),
                        vertices(i + 2),
                        vertices(i + 3),
                        vertices(i + 4),
                        vertices(i + 5)
                        )

                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' Both counts receive the merged total of position-and-normal records.
                SetVertexCount(GetNormalListCount(uniqueVertices)) ' Length of vertices
                SetUniqueVertexCount(GetNormalListCount(uniqueVertices)) ' Length of normals

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat  ' Length of triangles
                size += GetVertexCount() * 48
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastIndex = (GetTriangleCount() - 1) * 3

                For i = 0 To lastIndex Step 3
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i)))
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i + 1)))
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i + 2)))
                Next

                For Each vertex In uniqueVertices
                    WriteDoubleTo(stream, vertex.X)
                    WriteDoubleTo(stream, vertex.Y)
                    WriteDoubleTo(stream, vertex.Z)

                    If IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        WriteDoubleTo(stream, vertex.Xn)
                        WriteDoubleTo(stream, vertex.Yn)
                        WriteDoubleTo(stream, vertex.Zn)
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next
            End If

            ' Appended after the vertex records. On the copying branch, the index block before
            ' them may already be shorter because triangles were dropped.
            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex
                WriteValue(stream, m_SubmeshIndexFormat, submeshIndices(i))
            Next

            StoreStream(stream)

            stream = Nothing

            vertexIds = Nothing
            indexMap = Nothing

            uniqueVertices = Nothing
        End Sub

        ''' <summary>
        ''' Stores triangles together with extra line vertices, which are placed after the triangle
        ''' vertices in the same vertex block. Submesh indices that refer to line vertices are
        ''' shifted to those positions. Submesh entries below zero are written unchanged.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedMixed(ByVal triangleVertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal lineVertices() As Double, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer, ByVal lineVertexCount As Integer)
            Dim i As Integer
            Dim vertex As Vertex3D
            Dim vertexIds As Dictionary(Of Vertex3D, Integer)
            Dim indexMap As Dictionary(Of Integer, Integer)
            Dim uniqueVertices As List(Of Vertex3D)
            Dim inputIndex As Integer
            Dim uniqueIndex As Integer
            Dim vertexId As Integer
            Dim size As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastCoordinate As Integer
            Dim lastLineCoordinate As Integer
            Dim lastIndex As Integer
            Dim lastValue As Integer
            Dim lastLineValue As Integer
            Dim lastSubmeshIndex As Integer
            Dim submeshIndex As Integer

            m_HasNormals = False

            SetTriangleCount(triangleCount)
            SetSkippedCount(submeshIndexCount)

            If vertexCount <> triangleCount * 3 Then
                ' The record count is triangle vertices plus line vertices. The index width must
                ' cover both, because shifted submesh ids point into the line part.
                SetVertexCount(vertexCount + lineVertexCount) ' Number of vertices

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat
                size += GetVertexCount() * 24
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastIndex = GetTriangleCount() * 3 - 1

                For i = 0 To lastIndex
                    WriteValue(stream, m_IndexFormat, vertexIndices(i))
                Next

                ' Uses the input vertexCount rather than the combined count, so only triangle
                ' vertices are taken from triangleVertices. The line vertices follow from their
                ' own array.
                lastValue = vertexCount * 3 - 1

                For i = 0 To lastValue
                    WriteDoubleTo(stream, triangleVertices(i))
                Next

                ' Line vertex k ends up as record vertexCount + k, which is the id the submesh
                ' loop below produces for it.
                lastLineValue = lineVertexCount * 3 - 1

                For i = 0 To lastLineValue
                    WriteDoubleTo(stream, lineVertices(i))
                Next

            Else
                vertexIds = New Dictionary(Of Vertex3D, Integer)()
                uniqueVertices = New List(Of Vertex3D)

                ' Dictionary to convert an array of indices, indexing the
                ' vertices of triangles and line segments, into a shorter
                ' array, with indexing that corresponds to the vertices
                ' referenced by the input triangles and line segment.

                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)

                inputIndex = 0
                uniqueIndex = 0

                lastCoordinate = (vertexCount - 1) * 3

                For i = 0 To lastCoordinate Step 3
                    vertex =
                        New Vertex3D(
                            triangleVertices(i),
                            triangleVertices(i + 1),
                            triangleVertices(i + 2)
                            )

                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' Line vertices go into the same table after the triangle vertices, so a line
                ' point equal to a triangle corner shares its id, and inputIndex continues from
                ' vertexCount. The number of line vertices taken here is lineVertexCount.
                lastLineCoordinate = (lineVertexCount - 1) * 3

                For i = 0 To lastLineCoordinate Step 3
                    vertex =
                        New Vertex3D(
                            lineVertices(i),
                            lineVertices(i + 1),
                            lineVertices(i + 2)
                            )

                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' Merged count over triangle and line vertices together.
                SetVertexCount(GetVertexListCount(uniqueVertices)) ' Number of vertices

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat
                size += GetVertexCount() * 24
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastIndex = GetTriangleCount() * 3 - 1

                For i = 0 To lastIndex
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i)))
                Next

                For Each vertex In uniqueVertices
                    WriteDoubleTo(stream, vertex.X)
                    WriteDoubleTo(stream, vertex.Y)
                    WriteDoubleTo(stream, vertex.Z)
                Next
            End If

            ' Runs after both branches, so it handles the submesh indices whichever way the
            ' vertices were stored.
            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex
                submeshIndex = submeshIndices(i)

                ' Negative entries skip shifting and mapping and are written as they are. A
                ' non-negative entry k names line vertex k.
                If submeshIndex >= 0 Then
                    submeshIndex += vertexCount

                    ' indexMap is only assigned on the merging branch. On the copying branch it is
                    ' still Nothing, because VB locals of reference type start as Nothing, so the
                    ' shifted value is written directly. Example with vertexCount 6: entry 1
                    ' becomes 7, and on the merging branch then becomes indexMap(7), the merged id
                    ' of line vertex 1.
                    If indexMap IsNot Nothing Then
                        submeshIndex = indexMap.Item(submeshIndex)
                    End If
                End If

                WriteValue(stream, m_SubmeshIndexFormat, submeshIndex)
            Next

            StoreStream(stream)

            stream = Nothing

            vertexIds = Nothing
            indexMap = Nothing

            uniqueVertices = Nothing

        End Sub

        ''' <summary>
        ''' Mixed triangle and line storage with 48-byte records. Unlike WriteIndexedMixed, the
        ''' copying branch writes its submesh indices inside the branch and records the line vertex
        ''' count with SetEdgeCount. It also range-checks triangle indices against the triangle
        ''' vertices only.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedMixedWithNormals(ByVal triangleVertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal lineVertices() As Double, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer, ByVal lineVertexCount As Integer)
            Dim i As Integer
            Dim vertex As Vertex3DWithNormal
            Dim vertexIds As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim indexMap As Dictionary(Of Integer, Integer)
            Dim uniqueVertices As List(Of Vertex3DWithNormal)
            Dim inputIndex As Integer
            Dim uniqueIndex As Integer
            Dim vertexId As Integer
            Dim indexSize As Integer
            Dim size As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastCoordinate As Integer
            Dim lastLineCoordinate As Integer
            Dim lastIndex As Integer
            Dim lastVertexId As Integer
            Dim validTriangleCount As Integer
            Dim lastValue As Integer
            Dim lastLineValue As Integer
            Dim lastSubmeshIndex As Integer
            Dim submeshIndex As Integer

            m_HasNormals = True

            SetTriangleCount(triangleCount)
            SetSkippedCount(submeshIndexCount)

            If vertexCount <> triangleCount * 3 Then
                SetVertexCount(vertexCount + lineVertexCount) ' Number of vertices
                ' The line vertex count is recorded only on this branch; the merging branch does
                ' not set it.
                SetEdgeCount(lineVertexCount)

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                indexSize = 3 * m_IndexFormat
                size = GetTriangleCount() * indexSize
                size += GetVertexCount() * 48
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                ' The limit is the last triangle vertex, not the last record, so a triangle that
                ' names a line vertex is dropped.
                lastVertexId = vertexCount - 1
                validTriangleCount = GetTriangleCount()

                ' Triangles referencing a vertex that does not exist are left out
                lastIndex = GetTriangleCount() * 3 - 1

                For i = 0 To lastIndex Step 3
                    If vertexIndices(i) > lastVertexId OrElse
                       vertexIndices(i + 1) > lastVertexId OrElse
                       vertexIndices(i + 2) > lastVertexId Then
                        validTriangleCount -= 1
                    Else
                        WriteValue(stream, m_IndexFormat, vertexIndices(i))
                        WriteValue(stream, m_IndexFormat, vertexIndices(i + 1))
                        WriteValue(stream, m_IndexFormat, vertexIndices(i + 2))
                    End If
                Next

                ' Must be stored before reading back for the same reason as in the other normal
                ' writers: the vertex block offset is derived from this count.
                SetTriangleCount(validTriangleCount)

                lastValue = vertexCount * 6 - 1

                For i = 0 To lastValue Step 6
                    WriteDoubleTo(stream, triangleVertices(i))
                    WriteDoubleTo(stream, triangleVertices(i + 1))
                    WriteDoubleTo(stream, triangleVertices(i + 2))

                    If IsValidNormal(triangleVertices(i + 3), triangleVertices(i + 4), triangleVertices(i + 5)) Then
                        WriteDoubleTo(stream, triangleVertices(i + 3))
                        WriteDoubleTo(stream, triangleVertices(i + 4))
                        WriteDoubleTo(stream, triangleVertices(i + 5))
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next

                ' Line vertices get the same normal check and follow the triangle vertices, which
                ' makes line vertex k the record at vertexCount + k.
                lastLineValue = lineVertexCount * 6 - 1

                For i = 0 To lastLineValue Step 6
                    WriteDoubleTo(stream, lineVertices(i))
                    WriteDoubleTo(stream, lineVertices(i + 1))
                    WriteDoubleTo(stream, lineVertices(i + 2))

                    If IsValidNormal(lineVertices(i + 3), lineVertices(i + 4), lineVertices(i + 5)) Then
                        WriteDoubleTo(stream, lineVertices(i + 3))
                        WriteDoubleTo(stream, lineVertices(i + 4))
                        WriteDoubleTo(stream, lineVertices(i + 5))
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next

                lastSubmeshIndex = GetSkippedCount() - 1

                For i = 0 To lastSubmeshIndex
                    submeshIndex = submeshIndices(i)

                    ' No indexMap exists on this branch, so a non-negative entry is only shifted
                    ' past the triangle vertices.
                    If submeshIndex >= 0 Then
                        submeshIndex += vertexCount
                    End If

                    WriteValue(stream, m_SubmeshIndexFormat, submeshIndex)
                Next

            Else
                vertexIds = New Dictionary(Of Vertex3DWithNormal, Integer)()
                uniqueVertices = New List(Of Vertex3DWithNormal)

                ' Dictionary to convert an array of indices, indexing the
                ' vertices of triangles and line segments, into a shorter
                ' array, with indexing that corresponds to the vertices
                ' referenced by the input triangles and line segment.

                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)

                inputIndex = 0
                uniqueIndex = 0

                lastCoordinate = (vertexCount - 1) * 6

                For i = 0 To lastCoordinate Step 6
                    vertex =
                        New Vertex3DWithNormal(
                            triangleVertices(i),
                            triangleVertices(i + 1),
                            triangleVertices(i + 2),
                            triangleVertices(i + 3),
                            triangleVertices(i + 4),
                            triangleVertices(i + 5)
                            )

                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' Line vertices are merged into the same table and inputIndex continues from
                ' vertexCount. A line vertex equal to a triangle corner, normal included, reuses
                ' that corner's id.
                lastLineCoordinate = (lineVertexCount - 1) * 6

                For i = 0 To lastLineCoordinate Step 6
                    vertex =
                        New Vertex3DWithNormal(
                            lineVertices(i),
                            lineVertices(i + 1),
                            lineVertices(i + 2),
                            lineVertices(i + 3),
                            lineVertices(i + 4),
                            lineVertices(i + 5)
                            )

                    If Not vertexIds.TryGetValue(vertex, vertexId) Then
                        vertexId = uniqueIndex
                        vertexIds.Add(vertex, vertexId)
                        uniqueVertices.Add(vertex)
                        uniqueIndex += 1
                    End If

                    indexMap.Add(inputIndex, vertexId)
                    inputIndex += 1
                Next

                ' The merged total covers triangle and line vertices, and this copy sets it for
                ' both counts.
                SetVertexCount(GetNormalListCount(uniqueVertices)) ' Number of vertices
                SetUniqueVertexCount(GetNormalListCount(uniqueVertices)) ' Number of normals

                m_IndexFormat = ParseEnumValue(GetVertexCount(), m_IndexFormat)

                m_SubmeshIndexFormat =
                    ParseEnumValueFallback(GetSkippedCount(), m_SubmeshIndexFormat)

                size = GetTriangleCount() * 3 * m_IndexFormat
                size += GetVertexCount() * 48
                size += GetSkippedCount() * m_IndexFormat

                stream = New ContiguousMemoryStream(size)

                lastIndex = (GetTriangleCount() - 1) * 3

                For i = 0 To lastIndex Step 3
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i)))
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i + 1)))
                    WriteValue(stream, m_IndexFormat, indexMap.Item(vertexIndices(i + 2)))
                Next

                For Each vertex In uniqueVertices
                    WriteDoubleTo(stream, vertex.X)
                    WriteDoubleTo(stream, vertex.Y)
                    WriteDoubleTo(stream, vertex.Z)

                    If IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        WriteDoubleTo(stream, vertex.Xn)
                        WriteDoubleTo(stream, vertex.Yn)
                        WriteDoubleTo(stream, vertex.Zn)
                    Else
                        WriteDoubleTo(stream, 1.0)
                        WriteDoubleTo(stream, 0.0)
                        WriteDoubleTo(stream, 0.0)
                    End If
                Next

                ' On this path the submesh indices get the vertexCount shift used on the copy
                ' path and are then mapped to their merged ids.
                lastSubmeshIndex = GetSkippedCount() - 1

                For i = 0 To lastSubmeshIndex
                    submeshIndex = submeshIndices(i)

                    If submeshIndex >= 0 Then
                        ' An entry at or above lineVertexCount gives a key that was never added,
                        ' so Item throws before StoreStream runs.
                        submeshIndex = indexMap.Item(submeshIndex + vertexCount)
                    End If

                    WriteValue(stream, m_SubmeshIndexFormat, submeshIndex)
                Next
            End If

            StoreStream(stream)

            stream = Nothing

            vertexIds = Nothing
            indexMap = Nothing

            uniqueVertices = Nothing

        End Sub

        ''' <summary>
        ''' Accepts a normal only if no component is NaN, every component lies within −1 to 1, and
        ''' the three are not all zero; unit length is not checked. Example: (0, 0, 1) and (0.5,
        ''' 0.5, 0.5) pass, while (0, 0, 2) and (0, 0, 0) fail. Infinities fall outside the range
        ''' and fail.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function IsValidNormal(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
            Dim valid As Boolean

            If Not IsNaNValue(x) AndAlso
               Not IsNaNValue(y) AndAlso
               Not IsNaNValue(z) AndAlso
               Not (x < -1.0 OrElse
                    x > 1.0 OrElse
                    y < -1.0 OrElse
                    y > 1.0 OrElse
                    z < -1.0 OrElse
                    z > 1.0) AndAlso
               Not (x = 0.0 AndAlso
                    y = 0.0 AndAlso
                    z = 0.0) Then
                valid = True
            Else
                valid = False
            End If

            Return valid
        End Function

        ''' <summary>
        ''' Rebuilds the triangle list. For each index it reads the id, jumps into the vertex block
        ''' for that vertex's position, then returns to the next index. It works with both record
        ''' sizes; with normals, the normal part of each record is never read.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function ReadTriangles() As Triangle3DCollection

            Dim triangles As Triangle3DCollection
            Dim triangle As Triangle3D
            Dim vertexOffset As Integer
            Dim position As Long

            Dim i As Integer
            Dim offset As Integer      ' Offset of a vertex relative to the beginning of the vertex block
            Dim vertexSize As Integer

            ' Model vertices
            Dim vertex1 As Vertex3D
            Dim vertex2 As Vertex3D
            Dim vertex3 As Vertex3D

            Dim stream As ContiguousMemoryStream

            ' Number of triangles to be read
            Dim triangleCount As Integer

            triangles = New Triangle3DCollection(GetTriangleCount())

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            ' Offset of the vertex block, which follows the triangle vertex IDs
            vertexOffset = GetTriangleCount() * 3 * m_IndexFormat

            ' Size of a vertex in bytes
            If HasNormals() Then
                ' With 48-byte records only the first 24 bytes, the position, are read below, and
                ' the seek skips the rest.
                vertexSize = 48

            Else
                vertexSize = 24

            End If

            triangleCount = GetTriangleCount()

            ' Read triangles
            ' ==============

            For i = 1 To triangleCount

                ' Example: 2 triangles with m_IndexFormat at value 2 put the vertex block at byte
                ' 12. Id 3 with 24-byte records is read from byte 12 + 72 = 84.
                offset = ReadValue(stream, m_IndexFormat) * vertexSize
                ' The position is saved after the index is read, so seeking back resumes at the
                ' next index.
                position = GetStreamPosition(stream)
                SeekStream(stream, vertexOffset + offset, IO.SeekOrigin.Begin)

                vertex1 = New Vertex3D(ReadDoubleFrom(stream),
                                       ReadDoubleFrom(stream),
                                       ReadDoubleFrom(stream)
                )

                ' Return to the offset where the reading was started.
                SeekStream(stream, position, IO.SeekOrigin.Begin)

                offset = ReadValue(stream, m_IndexFormat) * vertexSize
                position = GetStreamPosition(stream)
                SeekStream(stream, vertexOffset + offset, IO.SeekOrigin.Begin)

                vertex2 = New Vertex3D(ReadDoubleFrom(stream),
                                       ReadDoubleFrom(stream),
                                       ReadDoubleFrom(stream)
                )

                SeekStream(stream, position, IO.SeekOrigin.Begin)

                offset = ReadValue(stream, m_IndexFormat) * vertexSize
                position = GetStreamPosition(stream)
                SeekStream(stream, vertexOffset + offset, IO.SeekOrigin.Begin)

                vertex3 = New Vertex3D(ReadDoubleFrom(stream),
                                       ReadDoubleFrom(stream),
                                       ReadDoubleFrom(stream)
                )

                SeekStream(stream, position, IO.SeekOrigin.Begin)

                triangle =
                    New Triangle3D(
                        vertex1, vertex2, vertex3
                    )

                AddTriangle(triangles, triangle)
            Next

            Return triangles
        End Function

        ''' <summary>
        ''' Same walk as ReadTriangles, but it always uses 48-byte records and reads the normal. It
        ''' only gives meaningful results for data stored by a normal-carrying write.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function ReadTrianglesWithNormals() As Triangle3DWithNormalsCollection

            Dim triangles As Triangle3DWithNormalsCollection
            Dim triangle As Triangle3DWithNormals
            Dim vertexOffset As Integer
            Dim position As Long

            Dim i As Integer
            Dim offset As Integer      ' Offset of a vertex relative to the beginning of the vertex block
            Dim vertexSize As Integer

            ' Model vertices and normals
            Dim vertex1 As Vertex3DWithNormal
            Dim vertex2 As Vertex3DWithNormal
            Dim vertex3 As Vertex3DWithNormal

            Dim stream As ContiguousMemoryStream

            ' Number of triangles to be read
            Dim triangleCount As Integer

            triangles = New Triangle3DWithNormalsCollection(GetTriangleCount())

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            ' Offset of the vertex block, which follows the triangle vertex IDs
            vertexOffset = GetTriangleCount() * 3 * m_IndexFormat

            ' Size of a vertex in bytes
            vertexSize = 48

            triangleCount = GetTriangleCount()

            ' Read triangles
            ' ==============

            For i = 1 To triangleCount

                offset = ReadValue(stream, m_IndexFormat) * vertexSize
                position = GetStreamPosition(stream)
                SeekStream(stream, vertexOffset + offset, IO.SeekOrigin.Begin)

                vertex1 = New Vertex3DWithNormal(ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream)
                )

                ' Return to the offset where the reading was started.
                SeekStream(stream, position, IO.SeekOrigin.Begin)

                offset = ReadValue(stream, m_IndexFormat) * vertexSize
                position = GetStreamPosition(stream)
                SeekStream(stream, vertexOffset + offset, IO.SeekOrigin.Begin)

                vertex2 = New Vertex3DWithNormal(ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream)
                )

                SeekStream(stream, position, IO.SeekOrigin.Begin)

                offset = ReadValue(stream, m_IndexFormat) * vertexSize
                position = GetStreamPosition(stream)
                SeekStream(stream, vertexOffset + offset, IO.SeekOrigin.Begin)

                vertex3 = New Vertex3DWithNormal(ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream),
                                                 ReadDoubleFrom(stream)
                )

                SeekStream(stream, position, IO.SeekOrigin.Begin)

                triangle =
                    New Triangle3DWithNormals(
                        vertex1, vertex2, vertex3
                    )

                AddTriangleWithNormals(triangles, triangle)
            Next

            Return triangles
        End Function

        ''' <summary>
        ''' Fills caller-supplied arrays in stored order: indices first, then positions packed as x,
        ''' y, z. The arrays must already hold at least triangleCount × 3 indices and vertexCount ×
        ''' 3 doubles. The vertex count is returned through the ByRef argument.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedMesh(ByRef vertexCount As Integer, ByVal vertices() As Double, ByVal vertexIndices() As Integer)

            ' Indices of the loops to be executed
            Dim i As Integer
            Dim valueIndex As Integer

            Dim stream As ContiguousMemoryStream

            Dim lastIndex As Integer
            Dim count As Integer
            Dim lastValue As Integer

            ' Set before reading so the caller learns how many entries of vertices are filled,
            ' three per vertex.
            vertexCount = GetVertexCount()    ' Number of vertices

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            ' Read triangle's vertex indices
            ' ==============================

            lastIndex = GetTriangleCount() * 3 - 1

            For i = 0 To lastIndex
                vertexIndices(i) = ReadValue(stream, m_IndexFormat)
            Next

            ' Read vertices
            ' =============
            If Not HasNormals() Then
                lastValue = GetVertexCount() * 3 - 1

                For i = 0 To lastValue
                    vertices(i) = ReadDoubleFrom(stream)
                Next

            Else
                ' With 48-byte records, each normal is read and discarded to keep the stream
                ' aligned on the next record. This leaves vertices packed three doubles per
                ' vertex.
                valueIndex = 0
                count = GetVertexCount()

                For i = 1 To count
                    vertices(valueIndex) = ReadDoubleFrom(stream)
                    valueIndex += 1
                    vertices(valueIndex) = ReadDoubleFrom(stream)
                    valueIndex += 1
                    vertices(valueIndex) = ReadDoubleFrom(stream)
                    valueIndex += 1

                    ' Skips the normal
                    ReadDoubleFrom(stream)
                    ReadDoubleFrom(stream)
                    ReadDoubleFrom(stream)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Splits each 48-byte record into the two arrays at the same index, so normals(i) to
        ''' normals(i + 2) belong to the vertex at vertices(i) to vertices(i + 2). It does not
        ''' consult HasNormals and always assumes 48-byte records.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedMeshWithNormals(ByRef vertexCount As Integer,
                                              ByVal vertices() As Double,
                                              ByVal normals() As Double,
                                              ByVal vertexIndices() As Integer)

            Dim i As Integer
            Dim stream As ContiguousMemoryStream

            Dim lastIndex As Integer
            Dim lastValue As Integer

            vertexCount = GetVertexCount()

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            lastIndex = GetTriangleCount() * 3 - 1

            For i = 0 To lastIndex
                vertexIndices(i) = ReadValue(stream, m_IndexFormat)
            Next

            lastValue = GetVertexCount() * 3 - 1

            For i = 0 To lastValue Step 3
                vertices(i) = ReadDoubleFrom(stream)
                vertices(i + 1) = ReadDoubleFrom(stream)
                vertices(i + 2) = ReadDoubleFrom(stream)

                normals(i) = ReadDoubleFrom(stream)
                normals(i + 1) = ReadDoubleFrom(stream)
                normals(i + 2) = ReadDoubleFrom(stream)
            Next

        End Sub

        ''' <summary>
        ''' Copies each record's six doubles into one array, position then normal, six per vertex.
        ''' This matches the interleaved layout the indexed normal writers take as input. It assumes
        ''' 48-byte records.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadVertexData(ByRef vertexCount As Integer,
                                  ByVal vertices() As Double,
                                  ByVal vertexIndices() As Integer)

            Dim i As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastIndex As Integer
            Dim lastValue As Integer

            vertexCount = GetVertexCount()

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            lastIndex = GetTriangleCount() * 3 - 1

            ' Reads vertex indices
            For i = 0 To lastIndex
                vertexIndices(i) = ReadValue(stream, m_IndexFormat)
            Next

            lastValue = GetVertexCount() * 6 - 1

            ' Reads vertices and their normals
            For i = 0 To lastValue Step 6
                vertices(i) = ReadDoubleFrom(stream)
                vertices(i + 1) = ReadDoubleFrom(stream)
                vertices(i + 2) = ReadDoubleFrom(stream)
                vertices(i + 3) = ReadDoubleFrom(stream)
                vertices(i + 4) = ReadDoubleFrom(stream)
                vertices(i + 5) = ReadDoubleFrom(stream)
            Next

        End Sub

        ''' <summary>
        ''' Reads like ReadIndexedMesh, then reads the trailing submesh indices at their own width.
        ''' Their count comes from GetSkippedCount and is returned through submeshIndexCount. On the
        ''' 48-byte branch the normals must be consumed, or the submesh indices would be read from
        ''' inside the vertex block.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedSubmesh(ByRef vertexCount As Integer,
                                      ByRef submeshIndexCount As Integer,
                                      ByVal vertices() As Double,
                                      ByVal vertexIndices() As Integer,
                                      ByVal submeshIndices() As Integer)

            Dim i As Integer
            Dim valueIndex As Integer
            Dim stream As ContiguousMemoryStream

            Dim lastIndex As Integer
            Dim count As Integer
            Dim lastValue As Integer
            Dim lastSubmeshIndex As Integer

            vertexCount = GetVertexCount()
            ' Returns the count the write stored through SetSkippedCount, so the caller knows how
            ' many submeshIndices entries are filled.
            submeshIndexCount = GetSkippedCount()

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            lastIndex = GetTriangleCount() * 3 - 1

            ' Loads the array containing the indices of the model vertices from which triangles are created

            For i = 0 To lastIndex
                vertexIndices(i) = ReadValue(stream, m_IndexFormat)
            Next

            If Not HasNormals() Then
                lastValue = GetVertexCount() * 3 - 1

                For i = 0 To lastValue
                    vertices(i) = ReadDoubleFrom(stream)
                Next

            Else
                valueIndex = 0
                count = GetVertexCount()

                For i = 1 To count
                    vertices(valueIndex) = ReadDoubleFrom(stream)
                    valueIndex += 1
                    vertices(valueIndex) = ReadDoubleFrom(stream)
                    valueIndex += 1
                    vertices(valueIndex) = ReadDoubleFrom(stream)
                    valueIndex += 1

                    ' Skips the normal
                    ReadDoubleFrom(stream)
                    ReadDoubleFrom(stream)
                    ReadDoubleFrom(stream)
                Next
            End If

            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex
                submeshIndices(i) = ReadValue(stream, m_SubmeshIndexFormat)
            Next
        End Sub

        ''' <summary>
        ''' Reads the index block, then the six-double records interleaved into vertices, then the
        ''' submesh indices. It assumes 48-byte records regardless of HasNormals.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedSubmeshWithNormals(ByRef vertexCount As Integer, ByRef submeshIndexCount As Integer, ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer)

            Dim i As Integer
            Dim stream As ContiguousMemoryStream

            Dim lastIndex As Integer
            Dim lastValue As Integer
            Dim lastSubmeshIndex As Integer

            vertexCount = GetVertexCount()
            submeshIndexCount = GetSkippedCount()

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            lastIndex = GetTriangleCount() * 3 - 1

            For i = 0 To lastIndex
                ' Reads the index of a vertex of the model
                vertexIndices(i) = ReadValue(stream, m_IndexFormat)
            Next

            ' Vertices and normals are sequentially stored

            lastValue = GetVertexCount() * 6 - 1

            For i = 0 To lastValue Step 6
                vertices(i) = ReadDoubleFrom(stream)
                vertices(i + 1) = ReadDoubleFrom(stream)
                vertices(i + 2) = ReadDoubleFrom(stream)

                ' normals

                vertices(i + 3) = ReadDoubleFrom(stream)
                vertices(i + 4) = ReadDoubleFrom(stream)
                vertices(i + 5) = ReadDoubleFrom(stream)
            Next

            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex
                submeshIndices(i) = ReadValue(stream, m_SubmeshIndexFormat)
            Next

        End Sub

        ''' <summary>
        ''' Same layout walk as ReadIndexedMeshWithNormals, followed by the trailing submesh
        ''' indices. After a mixed write the vertex count includes the line vertices, so the arrays
        ''' must be sized for the combined count.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadMixedIndexedMesh(ByRef vertexCount As Integer, ByRef submeshIndexCount As Integer, ByVal vertices() As Double, ByVal normals() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer)

            Dim i As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastIndex As Integer
            Dim lastValue As Integer
            Dim lastSubmeshIndex As Integer

            vertexCount = GetVertexCount()
            submeshIndexCount = GetSkippedCount()

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            lastIndex = GetTriangleCount() * 3 - 1

            ' Loads the array containing the indices of the model vertices from which triangles are created

            For i = 0 To lastIndex

                ' Reads the index of a vertex of the model
                vertexIndices(i) = ReadValue(stream, m_IndexFormat)

            Next

            lastValue = GetVertexCount() * 3 - 1

            ' Reads the vertices and the normals of the mesh.

            For i = 0 To lastValue Step 3

                vertices(i) = ReadDoubleFrom(stream)
                vertices(i + 1) = ReadDoubleFrom(stream)
                vertices(i + 2) = ReadDoubleFrom(stream)

                normals(i) = ReadDoubleFrom(stream)
                normals(i + 1) = ReadDoubleFrom(stream)
                normals(i + 2) = ReadDoubleFrom(stream)

            Next

            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex

                submeshIndices(i) = ReadValue(stream, m_SubmeshIndexFormat)

            Next

        End Sub

        ''' <summary>
        ''' Retrieves only the submesh indices, reading through the index block and six doubles per
        ''' vertex record to reach them. With no submesh indices it returns before opening a stream
        ''' and leaves submeshIndices untouched.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub SkipMesh(ByRef submeshIndexCount As Integer, ByVal submeshIndices() As Integer)

            Dim i As Integer
            Dim stream As ContiguousMemoryStream
            Dim lastIndex As Integer
            Dim lastValue As Integer
            Dim lastSubmeshIndex As Integer

            submeshIndexCount = GetSkippedCount()

            If submeshIndexCount = 0 Then
                Return
            End If

            stream = OpenReadStream()
            SeekStream(stream, 0, IO.SeekOrigin.Begin)

            lastIndex = GetTriangleCount() * 3 - 1

            ' Skips the triangle vertex indices
            For i = 0 To lastIndex
                ReadValue(stream, m_IndexFormat)
            Next

            ' Six doubles per record, matching the 48-byte layout, so the position lands at the
            ' start of the submesh block.
            lastValue = GetVertexCount() * 6 - 1

            ' Skips the vertices and normals
            For i = 0 To lastValue Step 6
                ReadDoubleFrom(stream)
                ReadDoubleFrom(stream)
                ReadDoubleFrom(stream)
                ReadDoubleFrom(stream)
                ReadDoubleFrom(stream)
                ReadDoubleFrom(stream)
            Next

            lastSubmeshIndex = GetSkippedCount() - 1

            For i = 0 To lastSubmeshIndex
                submeshIndices(i) = ReadValue(stream, m_SubmeshIndexFormat)
            Next
        End Sub

#End Region

#Region "Storage"

        ''' <summary>
        ''' Stores the written bytes so that the array length equals the data length, which
        ''' OpenReadStream relies on because it uses the whole array. When capacity exceeds the
        ''' length, ToArray copies just the written bytes. When they are equal, GetBuffer hands over
        ''' the stream's own buffer without copying.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Sub StoreStream(ByVal stream As ContiguousMemoryStream)

            If GetStreamCapacity(stream) <> GetStreamLength(stream) Then
                m_Data = ToByteArray(stream)

            Else
                m_Data = GetStreamBuffer(stream)

            End If

        End Sub

        ''' <summary>
        ''' Wraps m_Data for reading from offset 0 across its full length. Every read method opens a
        ''' fresh stream, so reads never share a position. After Close, m_Data is Nothing and
        ''' reading its Length throws.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function OpenReadStream() As ContiguousMemoryStream

            Dim stream As ContiguousMemoryStream =
                New ContiguousMemoryStream(CType(m_Data, Byte()), 0, CType(m_Data, Array).Length)

            SetStreamPosition(stream, 0)

            Return stream
        End Function

        ''' <summary>
        ''' Drops the stored bytes and the source reference. Calls after the first do nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub Close()

            If m_Closed Then
                Return
            End If

            m_Source = Nothing

            m_Data = Nothing

            m_Closed = True
        End Sub

#End Region

#Region "Helpers"

        ''' <summary>
        ''' Casts to List(Of Vertex3D), so a list of Vertex3DWithNormal would throw
        ''' InvalidCastException. The normal-carrying writers use GetNormalListCount instead.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetVertexListCount(ByVal list As Object) As Integer
            Return CType(list, List(Of Vertex3D)).Count
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub WriteDoubleTo(ByVal stream As Object, ByVal item As Double)
            CType(stream, ContiguousMemoryStream).WriteDouble(item)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetNormalListCount(ByVal list As Object) As Integer
            Return CType(list, List(Of Vertex3DWithNormal)).Count
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsNaNValue(ByVal value As Double) As Boolean
            Return Double.IsNaN(value)
        End Function

        ''' <summary>
        ''' Returns the new position; the callers here ignore it and use GetStreamPosition when they
        ''' need it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function SeekStream(ByVal stream As Object, ByVal offset As Long, ByVal origin As System.IO.SeekOrigin) As Long
            Return CType(stream, IO.MemoryStream).Seek(offset, origin)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetStreamPosition(ByVal stream As Object) As Long
            Return CType(stream, IO.MemoryStream).Position
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ReadDoubleFrom(ByVal stream As Object) As Double
            Return CType(stream, ContiguousMemoryStream).ReadDouble
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub AddTriangle(ByVal collection As Object, ByVal item As Triangle3D)
            CType(collection, Triangle3DCollection).Add(item)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ReadShortFrom(ByVal stream As Object) As Int16
            Return CType(stream, ContiguousMemoryStream).ReadInt16
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub AddTriangleWithNormals(ByVal collection As Object, ByVal item As Triangle3DWithNormals)
            CType(collection, Triangle3DWithNormalsCollection).Add(item)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetStreamCapacity(ByVal stream As Object) As Integer
            Return CType(stream, System.IO.MemoryStream).Capacity
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetStreamLength(ByVal stream As Object) As Long
            Return CType(stream, System.IO.MemoryStream).Length
        End Function

        ''' <summary>
        ''' Returns the underlying buffer, which can be longer than the data. StoreStream only takes
        ''' it when capacity equals length.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetStreamBuffer(ByVal stream As Object) As Object
            Return CType(stream, System.IO.MemoryStream).GetBuffer
        End Function

        ''' <summary>
        ''' Copies exactly Length bytes into a new array, dropping any unused capacity.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ToByteArray(ByVal stream As Object) As Object
            Return CType(stream, System.IO.MemoryStream).ToArray
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetStreamPosition(ByVal stream As Object, ByVal position As Long)
            CType(stream, System.IO.MemoryStream).Position = position
        End Sub

#End Region

    End Class

End Namespace
