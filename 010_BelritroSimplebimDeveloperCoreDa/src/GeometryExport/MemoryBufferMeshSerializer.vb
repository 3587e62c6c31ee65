' Packs triangle meshes into one byte array and unpacks them again, either as triangle collections
' or as flat index and coordinate arrays. Each writer first settles the vertex set, then picks an
' index width from the final vertex count and sizes a ContiguousMemoryStream from the counts. It
' then writes facet indices, vertex records and any secondary indices in that order and hands the
' stream to StoreBuffer, which keeps the bytes in EFZYdMCNBu. The readers wrap that array through
' OpenBufferStream and walk it in the same order, using m_HasNormals, m_IndexFormat,
' m_SubmeshIndexFormat and the counts kept through the base class setters. A writer must therefore
' run before any reader, and Close drops the stored array.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry


Namespace Global.GeometryExport

    ''' <summary>
    ''' Serializes triangle meshes into a memory buffer and reads them back.
    ''' </summary>
    Friend NotInheritable Class MemoryBufferMeshSerializer
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase


        ''' <summary>
        ''' Returns the flag that every writer with normals (the *WithNormals overloads) sets to True
        ''' and every writer without them sets to False. The readers use it to tell 48-byte vertices from 24-byte ones.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function HasNormals() As Boolean

            ' Every writer assigns m_HasNormals before anything else, so the value describes only
            ' the most recent writer call. A buffer written by one family and read as the other
            ' would be walked with the wrong stride.
            Return Me.m_HasNormals
        End Function

#Region "Writing"


        ''' <summary>
        ''' Buffer layout shared by every writer and reader here: all facet indices first (three per
        ''' triangle, m_IndexFormat bytes each), then the vertex block, then any secondary indices at
        ''' m_SubmeshIndexFormat bytes each. The readers compute byte offsets from this order, so every writer
        ''' must keep it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteTriangles(triangles As IEnumerable(Of Triangle3D), reserved As Integer)

            ' Marks the buffer as position-only. ReadTriangles, ReadIndexedMesh and
            ' ReadIndexedSubmesh take their 24-byte stride from this flag.
            Me.m_HasNormals = False

            ' nextIndex starts at the Integer default of 0 and always names the slot the next
            ' first-seen vertex will get. After each step it equals both vertices.Count and
            ' vertexMap.Count.
            Dim nextIndex As Integer
            ' deduplicate vertices; create mapping dictionary
            Dim vertexMap As Dictionary(Of Vertex3D, Integer) = New Dictionary(Of Vertex3D, Integer)()
            ' and collect a list of de-duplicated vertices
            Dim vertices As List(Of Vertex3D) = New List(Of Vertex3D)()
            ' The stored triangle count is reset to zero before the triangles are walked.
            Me.SetTriangleCount(0)

            ' triangles is enumerated twice, here and again in the facet loop below. Both passes
            ' must yield the same triangles in the same order. If a lazy sequence changed between
            ' passes, a corner missing from vertexMap would make the later lookup throw
            ' KeyNotFoundException.
            For Each triangle As Triangle3D In triangles

                Me.jvRYSrLWTg()

                ' Vertices get numbers in order of first appearance. Example: triangles (A,B,C)
                ' and (C,B,D) give A=0, B=1, C=2, D=3, so the facets written below become 0 1 2 2
                ' 1 3. Whether two corners count as the same vertex is decided by Vertex3D's own
                ' equality, which the dictionary uses.
                If Not vertexMap.ContainsKey(triangle.Vertex1) Then

                    vertexMap.Add(triangle.Vertex1, nextIndex)
                    vertices.Add(triangle.Vertex1)
                    nextIndex = nextIndex + 1
                End If

                If Not vertexMap.ContainsKey(triangle.Vertex2) Then

                    vertexMap.Add(triangle.Vertex2, nextIndex)
                    vertices.Add(triangle.Vertex2)
                    nextIndex = nextIndex + 1
                End If

                If Not vertexMap.ContainsKey(triangle.Vertex3) Then

                    vertexMap.Add(triangle.Vertex3, nextIndex)
                    vertices.Add(triangle.Vertex3)
                    nextIndex = nextIndex + 1
                End If
            Next

            ' get the index width for the vertex count
            m_IndexFormat = Me.ParseEnumValue(vertexMap.Count, m_IndexFormat)

            ' calculate stream capacity
            Dim capacity As Integer = Me.GetTriangleCount() * 3 * m_IndexFormat
            ' and coordinates
            Me.SetVertexCount(vertexMap.Count)

            ' A vertex record is three 8-byte doubles: X, Y, Z.
            Const VertexSize As Integer = 24

            ' Capacity is the byte count of everything written below. Example: 4 triangles at
            ' width 2 take 24 facet bytes, and 6 vertices add 6 * 24 = 144, for 168 in all.
            Dim vertexCount As Integer = GetVertexCount()
            capacity = capacity + vertexCount * VertexSize

            ' The stream is sized up front. StoreBuffer later compares this capacity with the
            ' length actually written.
            Dim stream As ContiguousMemoryStream = _
                New ContiguousMemoryStream(capacity)

            ' write facets
            For Each triangle As Triangle3D In triangles

                ' The first pass added every corner of these same triangles, so each lookup finds
                ' its key. The value written is the vertex's slot in the block below.
                Me.WriteValue(stream, m_IndexFormat, vertexMap(triangle.Vertex1))
                Me.WriteValue(stream, m_IndexFormat, vertexMap(triangle.Vertex2))
                Me.WriteValue(stream, m_IndexFormat, vertexMap(triangle.Vertex3))
            Next

            ' writing de-duplicated vertices
            For Each vertex As Vertex3D In vertices

                ' Vertices are written in list order, which is also their index order. Vertex i
                ' therefore starts at byte (facet bytes) + i * 24, the offset ReadTriangles
                ' computes.
                stream.WriteDouble(vertex.X)

                stream.WriteDouble(vertex.Y)

                stream.WriteDouble(vertex.Z)
            Next

            ' The finished bytes replace any buffer kept from an earlier write. Readers see the
            ' new mesh only after this call.
            Me.StoreBuffer(stream)

            ' clean-up
            stream = Nothing
            vertexMap = Nothing
            vertices = Nothing
        End Sub


        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteTrianglesWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), reserved As Integer)

            ' Marks the buffer as carrying normals, so readers that test HasNormals switch to the
            ' 48-byte stride.
            Me.m_HasNormals = True

            Dim nextIndex As Integer
            ' deduplicate vertices; create mapping dictionary
            Dim vertexMap As Dictionary(Of Vertex3DWithNormal, Integer) = _
                New Dictionary(Of Vertex3DWithNormal, Integer)()
            ' and collect a list of de-duplicated vertices
            Dim vertices As List(Of Vertex3DWithNormal) = _
                New List(Of Vertex3DWithNormal)()
            Me.SetTriangleCount(0)

            ' As in WriteTriangles, the sequence is walked twice and must repeat itself exactly.
            For Each triangle As Triangle3DWithNormals In triangles

                Me.jvRYSrLWTg()

                ' Whether two corners merge is decided by Vertex3DWithNormal's equality, which is
                ' what the dictionary keys on. Corners kept apart by that equality each get their
                ' own 48-byte record.
                If Not vertexMap.ContainsKey(triangle.Vertex1) Then

                    vertexMap.Add( _
                        triangle.Vertex1, nextIndex)
                    vertices.Add(triangle.Vertex1)
                    nextIndex = nextIndex + 1
                End If

                If Not vertexMap.ContainsKey(triangle.Vertex2) Then

                    vertexMap.Add( _
                        triangle.Vertex2, nextIndex)
                    vertices.Add(triangle.Vertex2)
                    nextIndex = nextIndex + 1
                End If

                If Not vertexMap.ContainsKey(triangle.Vertex3) Then

                    vertexMap.Add( _
                        triangle.Vertex3, nextIndex)
                    vertices.Add(triangle.Vertex3)
                    nextIndex = nextIndex + 1
                End If
            Next

            ' get the index width for the vertex count
            m_IndexFormat = Me.ParseEnumValue(vertexMap.Count, m_IndexFormat)

            ' calculate stream capacity
            Dim capacity As Integer = Me.GetTriangleCount() * 3 * m_IndexFormat
            ' and coordinates and normals
            Me.SetVertexCount(vertices.Count)
            ' The unique vertex count is given the same value as the vertex count. The
            ' position-only WriteTriangles does not make this call.
            Me.SetUniqueVertexCount(vertices.Count)

            ' A record is six doubles: position X, Y, Z, then normal Xn, Yn, Zn. Every
            ' normals-aware reader depends on this order.
            Const VertexSize As Integer = 48
            Dim vertexCount As Integer = GetVertexCount()
            ' Example: 4 triangles at width 2 take 24 facet bytes, and 6 vertices add 6 * 48 =
            ' 288, for 312 in all.
            capacity = capacity + vertexCount * VertexSize

            Dim stream As ContiguousMemoryStream = _
                New ContiguousMemoryStream(capacity)

            ' write facets
            For Each triangle As Triangle3DWithNormals In triangles

                ' Each lookup hits, because the first pass mapped every corner of the same
                ' sequence.
                Me.WriteValue(stream, m_IndexFormat, vertexMap(triangle.Vertex1))
                Me.WriteValue(stream, m_IndexFormat, vertexMap(triangle.Vertex2))
                Me.WriteValue(stream, m_IndexFormat, vertexMap(triangle.Vertex3))
            Next

            ' writing de-duplicated vertices
            For Each vertex As Vertex3DWithNormal In vertices

                stream.WriteDouble(vertex.X)

                stream.WriteDouble(vertex.Y)

                stream.WriteDouble(vertex.Z)

                ' Normals are written exactly as given. This writer does not pass them through
                ' IsValidNormal, unlike the indexed writers with normals.
                stream.WriteDouble(vertex.Xn)

                stream.WriteDouble(vertex.Yn)

                stream.WriteDouble(vertex.Zn)
            Next

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' clean-up
            stream = Nothing
            vertexMap = Nothing
            vertices = Nothing
        End Sub


        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedTriangles(coordinates() As Double, indices() As Integer, vertexCount As Integer, triangleCount As Integer)

            Dim index As Integer
            Dim vertex As Vertex3D

            Dim vertexMap As Dictionary(Of Vertex3D, Integer) = Nothing
            Dim indexMap As Dictionary(Of Integer, Integer) = Nothing
            Dim vertices As List(Of Vertex3D) = Nothing

            Dim sourceIndex, nextIndex, mappedIndex, capacity As Integer
            Dim stream As ContiguousMemoryStream
            Dim deduplicate As Boolean

            ' Marks the buffer as position-only, with 24-byte vertex records.
            Me.m_HasNormals = False
            ' The caller's triangle count is stored unchanged. Nothing in this method lowers it.
            Me.SetTriangleCount(triangleCount)

            ' separate vertices per triangle corner are de-duplicated
            deduplicate = (vertexCount = triangleCount * 3)

            ' Deduplication runs only when there is exactly one vertex per triangle corner, for
            ' example 10 triangles with 30 vertices. Any other count, such as 10 triangles sharing
            ' 12 vertices, is taken as already indexed and copied as is. With zero triangles and
            ' zero vertices the test is true, and the loops below do nothing.
            If deduplicate Then

                vertexMap = New Dictionary(Of Vertex3D, Integer)()
                ' collect a list of de-duplicated vertices
                vertices = New List(Of Vertex3D)()
                ' indexMap turns each source vertex number, from 0 to vertexCount - 1, into its
                ' deduplicated number. It is pre-sized for one entry per source vertex.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)
                sourceIndex = 0
                nextIndex = 0

                ' With Step 3, the bound (vertexCount - 1) * 3 visits offsets 0, 3, 6 and so on,
                ' so the loop runs vertexCount times. It reads exactly vertexCount * 3 doubles,
                ' which coordinates must hold.
                For index = 0 To (vertexCount - 1) * 3 Step 3

                    vertex = New Vertex3D(coordinates(index), _
                                          coordinates(index + 1), _
                                          coordinates(index + 2))

                    ' Example: six source vertices where vertex 3 equals vertex 1 map as 0→0, 1→1,
                    ' 2→2, 3→1, 4→3, 5→4, leaving five unique vertices.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        ' add new index
                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' and redirect current index to it
                    indexMap.Add(sourceIndex, mappedIndex)
                    ' sourceIndex tracks the source vertex number, which is index / 3.
                    sourceIndex = sourceIndex + 1
                Next

                ' The stored vertex count becomes the unique count, so the index width and the
                ' capacity below are sized for the smaller set.
                Me.SetVertexCount(vertices.Count)
            Else

                ' Already-indexed input keeps the caller's vertex count. The indices are written
                ' as given, with no range test in this method.
                Me.SetVertexCount(vertexCount)
            End If

            ' The width is chosen only once the vertex count is final, because index values reach
            ' up to GetVertexCount() - 1.
            m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)

            ' Facet bytes are triangles * 3 * m_IndexFormat. Example: 100 triangles with a width of 2
            ' take 600 bytes; 60 vertices add 60 * 24 = 1440, giving 2040 in all.
            capacity = Me.GetTriangleCount() * 3 * m_IndexFormat
            ' Each vertex adds 24 bytes for its three doubles.
            capacity = capacity + Me.GetVertexCount() * 24

            ' Capacity here matches the bytes written below, so StoreBuffer takes its equal-size
            ' branch.
            stream = New ContiguousMemoryStream(capacity)

            ' write facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1

                If deduplicate Then
                    ' indices holds source vertex numbers, and indexMap turns each into its
                    ' deduplicated number. An index outside 0 to vertexCount - 1 has no key, and
                    ' the lookup throws KeyNotFoundException.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index)))
                Else
                    ' Already-indexed facets keep the caller's numbering.
                    Me.WriteValue(stream, m_IndexFormat, indices(index))
                End If
            Next

            ' write vertices
            If deduplicate Then

                ' The unique vertices are written in the order they were numbered, so the remapped
                ' facet indices line up with the records.
                For Each vertex In vertices

                    stream.WriteDouble(vertex.X)

                    stream.WriteDouble(vertex.Y)

                    stream.WriteDouble(vertex.Z)
                Next
            Else

                ' The caller's flat X, Y, Z layout is the buffer's vertex layout, so the doubles
                ' are copied across one by one.
                For index = 0 To Me.GetVertexCount() * 3 - 1
                    stream.WriteDouble(coordinates(index))
                Next
            End If

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' clean-up
            stream = Nothing
            vertexMap = Nothing
            indexMap = Nothing
            vertices = Nothing
        End Sub


        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedTrianglesWithNormals(coordinates() As Double, indices() As Integer, vertexCount As Integer, triangleCount As Integer)

            Dim index As Integer
            Dim vertex As Vertex3DWithNormal

            Dim vertexMap As Dictionary(Of Vertex3DWithNormal, Integer) = Nothing
            Dim indexMap As Dictionary(Of Integer, Integer) = Nothing
            Dim vertices As List(Of Vertex3DWithNormal) = Nothing

            Dim sourceIndex, nextIndex, mappedIndex, capacity, indexSize As Integer
            Dim lastVertex, validTriangles As Integer
            Dim stream As ContiguousMemoryStream

            ' Marks the buffer as carrying normals, with 48-byte vertex records.
            Me.m_HasNormals = True
            ' The caller's triangle count is stored first. The indexed branch below may lower it
            ' once out-of-range triangles are dropped.
            Me.SetTriangleCount(triangleCount)

            ' Same one-vertex-per-corner test as the position-only writer. Here coordinates
            ' interleaves six doubles per vertex: position, then normal.
            If vertexCount = triangleCount * 3 Then

                vertexMap = New Dictionary(Of Vertex3DWithNormal, Integer)()
                ' collect a list of de-duplicated vertices
                vertices = New List(Of Vertex3DWithNormal)()
                ' indexMap is pre-sized for one entry per source vertex, to map it to its
                ' deduplicated number.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)
                sourceIndex = 0
                nextIndex = 0

                ' The bound (vertexCount - 1) * 6 with Step 6 runs vertexCount times, so
                ' coordinates must hold vertexCount * 6 doubles.
                For index = 0 To (vertexCount - 1) * 6 Step 6

                    vertex = New Vertex3DWithNormal( _
                        coordinates(index), _
                        coordinates(index + 1), _
                        coordinates(index + 2), _
                        coordinates(index + 3), _
                        coordinates(index + 4), _
                        coordinates(index + 5))

                    ' Both the position and the normal go into the key, so corners merge only when
                    ' Vertex3DWithNormal's equality matches them.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        ' add new index
                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' and redirect current index to it
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' both coordinates and normals
                Me.SetVertexCount(vertices.Count)
                ' The unique vertex count mirrors the vertex count for buffers with normals.
                Me.SetUniqueVertexCount(vertices.Count)

                ' The width is chosen from the deduplicated count, because the remapped indices
                ' never exceed it.
                m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)

                ' Example: 20 triangles at width 2 take 120 facet bytes, and 45 unique vertices
                ' add 45 * 48 = 2160, for 2280 in all.
                capacity = Me.GetTriangleCount() * 3 * m_IndexFormat
                capacity = capacity + Me.GetVertexCount() * 48

                ' Nothing is skipped in this branch, so the bytes written match the capacity.
                stream = New ContiguousMemoryStream(capacity)

                ' write facets
                For index = 0 To (Me.GetTriangleCount() - 1) * 3 Step 3
                    ' The bound (GetTriangleCount() - 1) * 3 with Step 3 starts each triangle at a
                    ' multiple of 3 and writes its three corners.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index)))
                    ' The lookups go through indexMap, so an index outside 0 to vertexCount - 1
                    ' throws KeyNotFoundException.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index + 1)))
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index + 2)))
                Next

                ' write de-duplicated vertices
                For Each vertex In vertices

                    ' The position is always written as stored.
                    stream.WriteDouble(vertex.X)
                    stream.WriteDouble(vertex.Y)
                    stream.WriteDouble(vertex.Z)

                    ' Each unique vertex's normal is tested once. Every normal in this branch is
                    ' either one that passed IsValidNormal or (1, 0, 0).
                    If Me.IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        stream.WriteDouble(vertex.Xn)
                        stream.WriteDouble(vertex.Yn)
                        stream.WriteDouble(vertex.Zn)
                    Else
                        ' replace an invalid normal with the X axis
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next
            Else

                ' Input without one vertex per corner keeps the caller's vertex count and layout.
                Me.SetVertexCount(vertexCount)

                ' The width is chosen from the caller's vertex count.
                m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)

                ' indexSize is the byte size of one triangle's three indices.
                indexSize = 3 * m_IndexFormat
                ' Capacity assumes every triangle is kept. When triangles are skipped below, fewer
                ' bytes are written than allocated, and StoreBuffer takes its other branch.
                capacity = Me.GetTriangleCount() * indexSize
                capacity = capacity + Me.GetVertexCount() * 48

                ' The stream is allocated for the full triangle count.
                stream = New ContiguousMemoryStream(capacity)

                ' lastVertex is the highest vertex number a facet may use. Example: 8 vertices
                ' give 7, so triangle (2, 7, 8) is dropped.
                lastVertex = Me.GetVertexCount() - 1
                ' validTriangles starts at the full count and loses one for each dropped triangle.
                validTriangles = Me.GetTriangleCount()

                ' write facets; skip those with an index out of range
                For index = 0 To Me.GetTriangleCount() * 3 - 1 Step 3

                    ' A triangle is dropped as soon as any one of its three indices is greater
                    ' than lastVertex.
                    If indices(index) > lastVertex OrElse _
                       indices(index + 1) > lastVertex OrElse _
                       indices(index + 2) > lastVertex Then

                        ' The triangle is counted off and none of its indices are written, so the
                        ' facet block shrinks by 3 * m_IndexFormat bytes per skipped triangle.
                        validTriangles = validTriangles - 1
                    Else
                        ' A kept triangle's indices are written unchanged, in their original
                        ' order.
                        Me.WriteValue(stream, m_IndexFormat, indices(index))
                        Me.WriteValue(stream, m_IndexFormat, indices(index + 1))
                        Me.WriteValue(stream, m_IndexFormat, indices(index + 2))
                    End If
                Next

                ' The stored count must match the facets actually written, because readers place
                ' the vertex block at GetTriangleCount() * 3 * m_IndexFormat. Example: 10
                ' triangles at width 2 with 2 dropped leave 48 facet bytes, the count becomes 8,
                ' and readers start the vertices at byte 48 rather than 60.
                Me.SetTriangleCount(validTriangles)

                ' write vertices
                For index = 0 To Me.GetVertexCount() * 6 - 1 Step 6

                    ' Every vertex is copied, including ones that only dropped triangles used, so
                    ' the vertex numbering stays the caller's.
                    stream.WriteDouble(coordinates(index))
                    stream.WriteDouble(coordinates(index + 1))
                    stream.WriteDouble(coordinates(index + 2))

                    ' A normal that fails IsValidNormal is written as (1, 0, 0), while its
                    ' position is kept.
                    If Me.IsValidNormal(coordinates(index + 3), coordinates(index + 4), coordinates(index + 5)) Then
                        stream.WriteDouble(coordinates(index + 3))
                        stream.WriteDouble(coordinates(index + 4))
                        stream.WriteDouble(coordinates(index + 5))
                    Else
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next
            End If

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' clean-up
            stream = Nothing
            vertexMap = Nothing
            indexMap = Nothing
            vertices = Nothing
        End Sub


        ''' <summary>
        ''' Adds secondaryIndexCount secondary indices after the vertex block. They are written
        ''' unchanged, at the m_SubmeshIndexFormat width.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedSubmesh(coordinates() As Double, indices() As Integer, secondaryIndices() As Integer, vertexCount As Integer,
                                        triangleCount As Integer, secondaryIndexCount As Integer)

            Dim index As Int32
            Dim vertex As Vertex3D
            ' deduplicated vertex map
            Dim vertexMap As Dictionary(Of Vertex3D, Integer) = Nothing
            Dim indexMap As Dictionary(Of Integer, Integer) = Nothing

            ' list of vertices
            Dim vertices As List(Of Vertex3D) = Nothing

            Dim sourceIndex, nextIndex, mappedIndex, capacity As Int32
            Dim stream As ContiguousMemoryStream
            Dim deduplicate As Boolean

            Me.m_HasNormals = False
            Me.SetTriangleCount(triangleCount)
            ' The secondary count goes to SetSkippedCount. The secondary loops below and every
            ' secondary reader take their bounds from GetSkippedCount().
            Me.SetSkippedCount(secondaryIndexCount)

            ' Same one-vertex-per-corner test as WriteIndexedTriangles. It looks only at the
            ' primary counts.
            deduplicate = (vertexCount = triangleCount * 3)

            ' Deduplication touches only the primary vertices and facets.
            If deduplicate Then

                ' deduplicate vertices; create mapping dictionary
                vertexMap = New Dictionary(Of Vertex3D, Integer)()
                ' collect a list of de-duplicated vertices
                vertices = New List(Of Vertex3D)()
                ' indexMap maps each source vertex number to its deduplicated number.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)
                sourceIndex = 0
                nextIndex = 0

                ' The loop runs vertexCount times and reads vertexCount * 3 doubles.
                For index = 0 To (vertexCount - 1) * 3 Step 3

                    vertex = New Vertex3D(coordinates(index), _
                                          coordinates(index + 1), _
                                          coordinates(index + 2))

                    ' A vertex that matches an earlier one takes that vertex's number.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' and redirect current index to it
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' The unique count drives both the index width and the vertex block size below.
                Me.SetVertexCount(vertices.Count)
            Else

                ' Already-indexed input keeps the caller's vertex count.
                Me.SetVertexCount(vertexCount)
            End If

            ' The primary width is chosen from the final vertex count, so it must come after the
            ' branch above.
            m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)
            ' Secondary indices get their own width, m_SubmeshIndexFormat, chosen from GetSkippedCount()
            ' separately from m_IndexFormat.
            m_SubmeshIndexFormat = Me.ParseEnumValueFallback(Me.GetSkippedCount(), m_SubmeshIndexFormat)

            ' calculate stream capacity: facets, vertices and secondary indices
            capacity = Me.GetTriangleCount() * 3 * m_IndexFormat
            ' Each vertex adds 24 bytes.
            capacity = capacity + Me.GetVertexCount() * 24
            capacity = capacity + Me.GetSkippedCount() * m_IndexFormat

            ' Allocate stream
            stream = New ContiguousMemoryStream(capacity)

            ' write facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1

                If deduplicate Then
                    ' Facet indices are remapped to deduplicated numbers. A key missing from
                    ' indexMap throws KeyNotFoundException.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index)))
                Else
                    ' Facet indices are written unchanged.
                    Me.WriteValue(stream, m_IndexFormat, indices(index))
                End If
            Next

            ' write vertices
            If deduplicate Then

                ' The unique vertices are written in their numbered order.
                For Each vertex In vertices

                    stream.WriteDouble(vertex.X)

                    stream.WriteDouble(vertex.Y)

                    stream.WriteDouble(vertex.Z)
                Next
            Else

                ' The caller's X, Y, Z doubles are copied straight across.
                For index = 0 To Me.GetVertexCount() * 3 - 1
                    stream.WriteDouble(coordinates(index))
                Next
            End If

            ' write secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' The secondary indices sit after the vertex block. ReadIndexedSubmesh and
                ' ReadSubmeshIndices can find them only by first reading through the facets and
                ' vertices.
                Me.WriteValue(stream, m_SubmeshIndexFormat, secondaryIndices(index))
            Next

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' destroy local variables
            stream = Nothing
            vertexMap = Nothing
            indexMap = Nothing
            vertices = Nothing
        End Sub


        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedSubmeshWithNormals(coordinates() As Double, indices() As Integer, secondaryIndices() As Integer, vertexCount As Integer,
                                        triangleCount As Integer, secondaryIndexCount As Integer)

            Dim index As Int32
            Dim vertex As Vertex3DWithNormal
            ' deduplicated vertex map
            Dim vertexMap As Dictionary(Of Vertex3DWithNormal, Integer) = Nothing
            Dim indexMap As Dictionary(Of Integer, Integer) = Nothing

            ' list of vertices
            Dim vertices As List(Of Vertex3DWithNormal) = Nothing

            ' local variables
            Dim sourceIndex, nextIndex, mappedIndex, capacity, indexSize As Int32
            Dim lastVertex, validTriangles As Int32
            Dim stream As ContiguousMemoryStream

            ' Marks the buffer as carrying normals, with 48-byte records.
            Me.m_HasNormals = True
            ' The caller's triangle count is stored first. The indexed branch may lower it.
            Me.SetTriangleCount(triangleCount)
            ' The secondary count is stored for the secondary loop and for the readers.
            Me.SetSkippedCount(secondaryIndexCount)

            ' Deduplicate only when there is one vertex per triangle corner. Each vertex is six
            ' doubles: position, then normal.
            If vertexCount = triangleCount * 3 Then

                ' deduplicate vertices; create mapping dictionary
                vertexMap = New Dictionary(Of Vertex3DWithNormal, Integer)()
                ' collect a list of de-duplicated vertices
                vertices = New List(Of Vertex3DWithNormal)()
                ' indexMap maps each source vertex number to its deduplicated number.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)
                sourceIndex = 0
                nextIndex = 0

                ' The loop runs vertexCount times and needs vertexCount * 6 doubles in
                ' coordinates.
                For index = 0 To (vertexCount - 1) * 6 Step 6

                    vertex = New Vertex3DWithNormal( _
                            coordinates(index), coordinates(index + 1), coordinates(index + 2), _
                            coordinates(index + 3), coordinates(index + 4), coordinates(index + 5))

                    ' Corners merge only when Vertex3DWithNormal's equality matches them.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' and redirect current index to it
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' ... both coordinates and normals
                Me.SetVertexCount(vertices.Count)
                ' The unique vertex count mirrors the vertex count for buffers with normals.
                Me.SetUniqueVertexCount(vertices.Count)

                ' The primary width is chosen from the unique count.
                m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)
                ' Secondary indices get their own width, chosen from their count.
                m_SubmeshIndexFormat = Me.ParseEnumValueFallback(Me.GetSkippedCount(), m_SubmeshIndexFormat)

                ' Example: 20 triangles at width 2 take 120 bytes, and 45 unique vertices add
                ' 2160.
                capacity = Me.GetTriangleCount() * 3 * m_IndexFormat
                capacity = capacity + Me.GetVertexCount() * 48
                capacity = capacity + Me.GetSkippedCount() * m_IndexFormat

                ' Allocate stream
                stream = New ContiguousMemoryStream(capacity)

                ' write facets
                For index = 0 To (Me.GetTriangleCount() - 1) * 3 Step 3
                    ' Facet indices are remapped. A key missing from indexMap throws
                    ' KeyNotFoundException.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index)))
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index + 1)))
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index + 2)))
                Next

                ' writing de-duplicated vertices
                For Each vertex In vertices

                    stream.WriteDouble(vertex.X)
                    stream.WriteDouble(vertex.Y)
                    stream.WriteDouble(vertex.Z)

                    ' An invalid normal is written as (1, 0, 0), and its position is kept.
                    If Me.IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        stream.WriteDouble(vertex.Xn)
                        stream.WriteDouble(vertex.Yn)
                        stream.WriteDouble(vertex.Zn)
                    Else
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next
            Else

                ' Input without one vertex per corner keeps the caller's vertex count.
                Me.SetVertexCount(vertexCount)

                ' The primary width is chosen from the caller's vertex count.
                m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)
                ' The secondary width is chosen separately, from the secondary count.
                m_SubmeshIndexFormat = Me.ParseEnumValueFallback(Me.GetSkippedCount(), m_SubmeshIndexFormat)

                indexSize = 3 * m_IndexFormat
                capacity = Me.GetTriangleCount() * indexSize
                capacity = capacity + Me.GetVertexCount() * 48
                capacity = capacity + Me.GetSkippedCount() * m_IndexFormat

                ' Allocate stream
                stream = New ContiguousMemoryStream(capacity)

                ' lastVertex is the highest vertex number a kept facet may use.
                lastVertex = Me.GetVertexCount() - 1
                ' This counter drops by one for each triangle that is skipped.
                validTriangles = Me.GetTriangleCount()

                ' write facets; skip those with an index out of range
                For index = 0 To Me.GetTriangleCount() * 3 - 1 Step 3

                    ' A triangle is skipped if any of its three indices is above lastVertex.
                    If indices(index) > lastVertex OrElse _
                       indices(index + 1) > lastVertex OrElse _
                       indices(index + 2) > lastVertex Then

                        validTriangles = validTriangles - 1
                    Else
                        Me.WriteValue(stream, m_IndexFormat, indices(index))
                        Me.WriteValue(stream, m_IndexFormat, indices(index + 1))
                        Me.WriteValue(stream, m_IndexFormat, indices(index + 2))
                    End If
                Next

                ' The stored count matches the facets written, so readers find the vertex block
                ' right after them.
                Me.SetTriangleCount(validTriangles)

                ' write vertices
                For index = 0 To Me.GetVertexCount() * 6 - 1 Step 6

                    ' Every vertex is copied, with six doubles per record.
                    stream.WriteDouble(coordinates(index))
                    stream.WriteDouble(coordinates(index + 1))
                    stream.WriteDouble(coordinates(index + 2))

                    ' A normal that fails IsValidNormal is written as (1, 0, 0).
                    If Me.IsValidNormal(coordinates(index + 3), coordinates(index + 4), coordinates(index + 5)) Then
                        stream.WriteDouble(coordinates(index + 3))
                        stream.WriteDouble(coordinates(index + 4))
                        stream.WriteDouble(coordinates(index + 5))
                    Else
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next
            End If

            ' write secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' In both branches the secondary indices are written as given, after the vertex
                ' block.
                Me.WriteValue(stream, m_SubmeshIndexFormat, secondaryIndices(index))
            Next

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' destroy local variables
            stream = Nothing
            vertexMap = Nothing
            indexMap = Nothing
            vertices = Nothing
        End Sub


        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedMixed(coordinates() As Double, indices() As Integer, secondaryIndices() As Integer, secondaryCoordinates() As Double, vertexCount As Integer,
                                        triangleCount As Integer, secondaryIndexCount As Integer, secondaryVertexCount As Integer)

            Dim index As Int32
            Dim vertex As Vertex3D

            ' deduplicated vertex map
            Dim vertexMap As Dictionary(Of Vertex3D, Integer) = Nothing
            Dim indexMap As Dictionary(Of Integer, Integer) = Nothing

            ' list of vertices
            Dim vertices As List(Of Vertex3D) = Nothing

            ' local variables
            Dim sourceIndex, nextIndex, mappedIndex, capacity As Int32
            Dim stream As ContiguousMemoryStream
            Dim deduplicate As Boolean

            ' Marks the buffer as position-only.
            Me.m_HasNormals = False
            Me.SetTriangleCount(triangleCount)
            ' The secondary index count is stored for the loops and the readers.
            Me.SetSkippedCount(secondaryIndexCount)

            ' Only the primary vertexCount is compared with triangleCount * 3. The second vertex
            ' set plays no part in the choice.
            deduplicate = (vertexCount = triangleCount * 3)

            ' Deduplication merges the primary and second vertex sets into one numbering.
            If deduplicate Then

                ' deduplicate vertices
                '    create mapping dictionary
                vertexMap = New Dictionary(Of Vertex3D, Integer)()

                'collect a list of de-duplicated vertices
                vertices = New List(Of Vertex3D)()
                ' indexMap is pre-sized for the primary vertices. The second set's entries follow.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)
                sourceIndex = 0
                nextIndex = 0

                ' The loop runs vertexCount times and reads vertexCount * 3 doubles.
                For index = 0 To (vertexCount - 1) * 3 Step 3

                    vertex = New Vertex3D( _
                            coordinates(index), _
                            coordinates(index + 1), _
                            coordinates(index + 2))

                    ' A vertex that matches an earlier one takes that vertex's number.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        ' add mapping between vertex and new index
                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' Primary vertices get keys 0 to vertexCount - 1 in indexMap.
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' the second vertex set continues the same mapping
                For index = 0 To (secondaryVertexCount - 1) * 3 Step 3

                    ' sourceIndex keeps counting, so second-set vertices get keys vertexCount,
                    ' vertexCount + 1 and so on. Example: 6 primary and 2 secondary vertices give
                    ' keys 6 and 7. A secondary vertex equal to a primary one maps to that primary
                    ' vertex's number.
                    vertex = New Vertex3D( _
                            secondaryCoordinates(index), _
                            secondaryCoordinates(index + 1), _
                            secondaryCoordinates(index + 2))

                    ' The same map is used, so duplicates across the two sets are merged too.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' The second-set key follows the last primary key.
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' The unique count spans both sets.
                Me.SetVertexCount(vertices.Count)
            Else

                ' Without deduplication the two sets are stacked, primary first. Example: 12 and 4
                ' vertices give 16.
                Me.SetVertexCount(vertexCount + secondaryVertexCount)
            End If

            ' The primary width covers the whole stacked or merged vertex count.
            m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)
            m_SubmeshIndexFormat = Me.ParseEnumValueFallback(Me.GetSkippedCount(), m_SubmeshIndexFormat)

            capacity = Me.GetTriangleCount() * 3 * m_IndexFormat
            ' 24 bytes per vertex across both sets.
            capacity = capacity + Me.GetVertexCount() * 24
            capacity = capacity + Me.GetSkippedCount() * m_IndexFormat

            ' Allocate stream
            stream = New ContiguousMemoryStream(capacity)

            ' write facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1

                If deduplicate Then
                    ' Primary facet indices are remapped. A key missing from indexMap throws
                    ' KeyNotFoundException.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index)))
                Else
                    Me.WriteValue(stream, m_IndexFormat, indices(index))
                End If
            Next

            ' write vertices
            If deduplicate Then

                ' The merged vertices are written in their numbered order.
                For Each vertex In vertices

                    stream.WriteDouble(vertex.X)

                    stream.WriteDouble(vertex.Y)

                    stream.WriteDouble(vertex.Z)
                Next
            Else

                ' The primary set comes first, so second-set vertex k sits at stacked number
                ' vertexCount + k.
                For index = 0 To vertexCount * 3 - 1
                    stream.WriteDouble(coordinates(index))
                Next

                ' The second set follows straight after the primary set.
                For index = 0 To secondaryVertexCount * 3 - 1
                    stream.WriteDouble(secondaryCoordinates(index))
                Next
            End If

            ' write secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' Secondary indices follow the vertex block at their own width.
                Me.WriteValue(stream, m_SubmeshIndexFormat, secondaryIndices(index))
            Next

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' destroy local variables
            stream = Nothing
            vertexMap = Nothing
            indexMap = Nothing
            vertices = Nothing
        End Sub


        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedMixedWithNormals(coordinates() As Double, indices() As Integer, secondaryIndices() As Integer, secondaryCoordinates() As Double, vertexCount As Integer,
                                        triangleCount As Integer, secondaryIndexCount As Integer, secondaryVertexCount As Integer)

            Dim index As Int32
            Dim vertex As Vertex3DWithNormal

            ' deduplicated vertex map
            Dim vertexMap As Dictionary(Of Vertex3DWithNormal, Integer) = Nothing
            Dim indexMap As Dictionary(Of Integer, Integer) = Nothing

            ' list of vertices
            Dim vertices As List(Of Vertex3DWithNormal) = Nothing

            ' local variables
            Dim sourceIndex, nextIndex, mappedIndex, capacity, indexSize As Int32
            Dim lastVertex, validTriangles, secondaryIndex As Int32
            Dim stream As ContiguousMemoryStream

            ' Marks the buffer as carrying normals, with 48-byte records.
            Me.m_HasNormals = True
            ' The caller's count is stored first. The indexed branch may lower it.
            Me.SetTriangleCount(triangleCount)
            ' The secondary index count is stored for the loops and the readers.
            Me.SetSkippedCount(secondaryIndexCount)

            ' Only the primary counts decide whether deduplication runs.
            If vertexCount = triangleCount * 3 Then

                ' deduplicate vertices
                '    create mapping dictionary
                vertexMap = New Dictionary(Of Vertex3DWithNormal, Integer)()

                'collect a list of de-duplicated vertices
                vertices = New List(Of Vertex3DWithNormal)()
                ' indexMap is pre-sized for the primary vertices.
                indexMap = New Dictionary(Of Integer, Integer)(vertexCount)
                sourceIndex = 0
                nextIndex = 0

                ' The loop runs vertexCount times over six doubles each.
                For index = 0 To (vertexCount - 1) * 6 Step 6

                    vertex = New Vertex3DWithNormal( _
                        coordinates(index), _
                        coordinates(index + 1), _
                        coordinates(index + 2), _
                        coordinates(index + 3), _
                        coordinates(index + 4), _
                        coordinates(index + 5))

                    ' Corners merge only when Vertex3DWithNormal's equality matches them.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        ' add mapping between vertex and new index
                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' Primary keys run from 0 to vertexCount - 1.
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' the second vertex set continues the same mapping
                For index = 0 To (secondaryVertexCount - 1) * 6 Step 6

                    ' The second set continues the keys from vertexCount on, six doubles per
                    ' vertex.
                    vertex = New Vertex3DWithNormal( _
                        secondaryCoordinates(index), _
                        secondaryCoordinates(index + 1), _
                        secondaryCoordinates(index + 2), _
                        secondaryCoordinates(index + 3), _
                        secondaryCoordinates(index + 4), _
                        secondaryCoordinates(index + 5))

                    ' A second-set vertex equal to an earlier one, from either set, reuses its
                    ' number.
                    If Not vertexMap.TryGetValue(vertex, mappedIndex) Then

                        mappedIndex = nextIndex
                        vertexMap.Add(vertex, mappedIndex)
                        vertices.Add(vertex)
                        nextIndex = nextIndex + 1
                    End If

                    ' The second-set key follows the previous one.
                    indexMap.Add(sourceIndex, mappedIndex)
                    sourceIndex = sourceIndex + 1
                Next

                ' ... both coordinates and normals
                Me.SetVertexCount(vertices.Count)
                ' The unique vertex count mirrors the merged count.
                Me.SetUniqueVertexCount(vertices.Count)

                ' The primary width is chosen from the merged count.
                m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)
                m_SubmeshIndexFormat = Me.ParseEnumValueFallback(Me.GetSkippedCount(), m_SubmeshIndexFormat)

                ' 48 bytes per merged vertex are added after the facet bytes.
                capacity = Me.GetTriangleCount() * 3 * m_IndexFormat
                capacity = capacity + Me.GetVertexCount() * 48
                capacity = capacity + Me.GetSkippedCount() * m_IndexFormat

                ' Allocate stream
                stream = New ContiguousMemoryStream(capacity)

                ' write facets
                For index = 0 To (Me.GetTriangleCount() - 1) * 3 Step 3
                    ' Primary facet indices are remapped. A key missing from indexMap throws
                    ' KeyNotFoundException.
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index)))
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index + 1)))
                    Me.WriteValue(stream, m_IndexFormat, indexMap(indices(index + 2)))
                Next

                ' writing de-duplicated vertices
                For Each vertex In vertices

                    ' Positions are written as stored.
                    stream.WriteDouble(vertex.X)
                    stream.WriteDouble(vertex.Y)
                    stream.WriteDouble(vertex.Z)

                    ' An invalid normal is written as (1, 0, 0).
                    If Me.IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        stream.WriteDouble(vertex.Xn)
                        stream.WriteDouble(vertex.Yn)
                        stream.WriteDouble(vertex.Zn)
                    Else
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next

                ' write secondary indices
                For index = 0 To Me.GetSkippedCount() - 1
                    ' In this branch the secondary indices are written as given, with no offset
                    ' added.
                    Me.WriteValue(stream, m_SubmeshIndexFormat, secondaryIndices(index))
                Next
            Else

                ' The stacked count covers both sets. Example: 12 and 4 vertices give 16.
                Me.SetVertexCount(vertexCount + secondaryVertexCount)
                ' AoxY1QttvT receives the second set's count. In the shown code it is called only
                ' from this branch.
                Me.AoxY1QttvT(secondaryVertexCount)

                ' The primary width is chosen from the stacked count.
                m_IndexFormat = Me.ParseEnumValue(Me.GetVertexCount(), m_IndexFormat)
                m_SubmeshIndexFormat = Me.ParseEnumValueFallback(Me.GetSkippedCount(), m_SubmeshIndexFormat)

                ' indexSize is the byte size of one triangle's three indices.
                indexSize = 3 * m_IndexFormat
                ' Capacity assumes every triangle is kept.
                capacity = Me.GetTriangleCount() * indexSize
                capacity = capacity + Me.GetVertexCount() * 48
                capacity = capacity + Me.GetSkippedCount() * m_IndexFormat

                ' Allocate stream
                stream = New ContiguousMemoryStream(capacity)

                ' lastVertex covers only the primary set, so a facet is kept only when all its
                ' indices fall in the first vertexCount vertices. Example: with 12 primary and 4
                ' secondary vertices lastVertex is 11, and triangle (3, 11, 12) is skipped.
                lastVertex = vertexCount - 1
                validTriangles = Me.GetTriangleCount()

                ' write facets; skip those with an index out of range
                For index = 0 To Me.GetTriangleCount() * 3 - 1 Step 3

                    ' Any one index above lastVertex drops the whole triangle.
                    If indices(index) > lastVertex OrElse _
                       indices(index + 1) > lastVertex OrElse _
                       indices(index + 2) > lastVertex Then

                        ' A dropped triangle writes no bytes.
                        validTriangles = validTriangles - 1
                    Else
                        Me.WriteValue(stream, m_IndexFormat, indices(index))
                        Me.WriteValue(stream, m_IndexFormat, indices(index + 1))
                        Me.WriteValue(stream, m_IndexFormat, indices(index + 2))
                    End If
                Next

                ' The stored count matches the facets written, so readers find the vertex block
                ' right after them.
                Me.SetTriangleCount(validTriangles)

                ' write vertices
                For index = 0 To vertexCount * 6 - 1 Step 6

                    ' The primary set is copied first, with six doubles per vertex.
                    stream.WriteDouble(coordinates(index))
                    stream.WriteDouble(coordinates(index + 1))
                    stream.WriteDouble(coordinates(index + 2))

                    ' An invalid normal is written as (1, 0, 0).
                    If Me.IsValidNormal(coordinates(index + 3), coordinates(index + 4), coordinates(index + 5)) Then
                        stream.WriteDouble(coordinates(index + 3))
                        stream.WriteDouble(coordinates(index + 4))
                        stream.WriteDouble(coordinates(index + 5))
                    Else
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next

                ' write the second vertex set
                For index = 0 To secondaryVertexCount * 6 - 1 Step 6

                    ' The second set follows, so its vertex k becomes stacked vertex vertexCount +
                    ' k.
                    stream.WriteDouble(secondaryCoordinates(index))
                    stream.WriteDouble(secondaryCoordinates(index + 1))
                    stream.WriteDouble(secondaryCoordinates(index + 2))

                    ' Normals in the second set get the same check and the same replacement.
                    If Me.IsValidNormal(secondaryCoordinates(index + 3), secondaryCoordinates(index + 4), secondaryCoordinates(index + 5)) Then
                        stream.WriteDouble(secondaryCoordinates(index + 3))
                        stream.WriteDouble(secondaryCoordinates(index + 4))
                        stream.WriteDouble(secondaryCoordinates(index + 5))
                    Else
                        stream.WriteDouble(1.0)
                        stream.WriteDouble(0.0)
                        stream.WriteDouble(0.0)
                    End If
                Next

                ' write secondary indices; they refer to the vertices after the first set
                For index = 0 To Me.GetSkippedCount() - 1

                    ' Secondary numbers arrive relative to the second set.
                    secondaryIndex = secondaryIndices(index)

                    ' Non-negative values are moved past the primary set, so secondary 0 lands on
                    ' stacked vertex vertexCount. Example: with vertexCount 12, a secondary 3
                    ' becomes 15, while -1 passes through as -1.
                    If secondaryIndex >= 0 Then
                        secondaryIndex = secondaryIndex + vertexCount
                    End If

                    ' Each value is written at the secondary width, after the vertex block.
                    Me.WriteValue(stream, m_SubmeshIndexFormat, secondaryIndex)
                Next
            End If

            ' Replaces the stored buffer with this mesh.
            Me.StoreBuffer(stream)

            ' destroy local variables
            stream = Nothing
            vertexMap = Nothing
            indexMap = Nothing
            vertices = Nothing
        End Sub


        ''' <summary>
        ''' Accepts a normal when each component lies in -1 to 1, the components are not all zero,
        ''' and none is NaN. Length is not checked, so (0.5, 0, 0) passes. Example: (0, 0, 2) fails
        ''' the range test, and (0, 0, 0) fails the zero test.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function IsValidNormal(x As Double, y As Double, z As Double) As Boolean

            ' Positive or negative infinity falls outside -1 to 1 and is rejected here.
            If x > 1.0 OrElse x < -1.0 Then Return False
            If y > 1.0 OrElse y < -1.0 Then Return False
            If z > 1.0 OrElse z < -1.0 Then Return False

            ' a zero vector is no normal
            If x = 0.0 AndAlso y = 0.0 AndAlso z = 0.0 Then Return False

            ' NaN compares false with everything, so it gets past the range and zero tests above
            ' and needs this separate check. (NaN, 0, 0) is rejected only by this line.
            If Double.IsNaN(x) OrElse Double.IsNaN(y) OrElse Double.IsNaN(z) Then Return False

            ' Every remaining case lies in range, is non-zero and is not NaN.
            Return True
        End Function

#End Region

#Region "Reading"


        ''' <summary>
        ''' Rebuilds each triangle by reading its three facet indices in order. For each one it
        ''' seeks to that vertex's record and then back to the next index.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function ReadTriangles() As Triangle3DCollection

            Dim collection As Triangle3DCollection
            Dim triangle As Triangle3D
            Dim vertexDataStart As Int32
            Dim indexPosition As Int64

            Dim triangleIndex, vertexOffset, vertexSize As Int32

            Dim vertex1 As Vertex3D, vertex2 As Vertex3D, vertex3 As Vertex3D
            Dim stream As ContiguousMemoryStream

            Dim triangleCount As Int32

            ' The collection is pre-sized to the stored triangle count.
            collection = New Triangle3DCollection( _
                    Me.GetTriangleCount())

            ' The stream is built over EFZYdMCNBu, so a writer must have stored a buffer first.
            stream = Me.OpenBufferStream()

            stream.Seek(0, SeekOrigin.Begin)

            ' vertices follow the facets
            vertexDataStart = Me.GetTriangleCount() * 3 * m_IndexFormat

            ' With normals the stride is 48, but only the first three doubles, the position, are
            ' read. The normal part of each record is ignored.
            If Me.HasNormals() Then
                vertexSize = 48
            Else
                vertexSize = 24
            End If

            ' Zero triangles leave the loop empty and return an empty collection.
            triangleCount = Me.GetTriangleCount()

            For triangleIndex = 1 To triangleCount

                ' Example: at width 2 with 100 triangles, vertexDataStart is 600. An index of 5
                ' with 24-byte records gives an offset of 120 and a seek to byte 720.
                vertexOffset = Me.ReadValue(stream, m_IndexFormat) * vertexSize
                ' The position just past this index is saved so the next index can be read from
                ' it.
                indexPosition = stream.Position
                stream.Seek(vertexDataStart + vertexOffset, SeekOrigin.Begin)

                vertex1 = _
                    New Vertex3D( _
                        stream.ReadDouble(), _
                        stream.ReadDouble(), _
                        stream.ReadDouble())

                ' The seek back to indexPosition must come before the next ReadValue call, which
                ' reads from the current position. Without it the next index would be taken from
                ' inside the vertex data.
                stream.Seek(indexPosition, SeekOrigin.Begin)

                ' The second corner is read the same way, starting from the restored index
                ' position.
                vertexOffset = Me.ReadValue(stream, m_IndexFormat) * vertexSize
                indexPosition = stream.Position
                stream.Seek(vertexDataStart + vertexOffset, SeekOrigin.Begin)

                vertex2 = _
                    New Vertex3D( _
                        stream.ReadDouble(), _
                        stream.ReadDouble(), _
                        stream.ReadDouble())

                stream.Seek(indexPosition, SeekOrigin.Begin)

                ' The third corner follows the same read, seek and return pattern.
                vertexOffset = Me.ReadValue(stream, m_IndexFormat) * vertexSize
                indexPosition = stream.Position
                stream.Seek(vertexDataStart + vertexOffset, SeekOrigin.Begin)

                vertex3 = _
                    New Vertex3D( _
                        stream.ReadDouble(), _
                        stream.ReadDouble(), _
                        stream.ReadDouble())

                ' After the third return, the stream sits at the next triangle's first index.
                stream.Seek(indexPosition, SeekOrigin.Begin)

                triangle = New Triangle3D( _
                        vertex1, _
                        vertex2, _
                        vertex3)

                ' Triangles are added in facet order, which is the order the writer stored them.
                collection.Add(triangle)
            Next

            Return collection
        End Function


        ''' <summary>
        ''' Works like ReadTriangles, except that each vertex is read as six doubles, position then
        ''' normal.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Function ReadTrianglesWithNormals() As Triangle3DWithNormalsCollection

            Dim collection As Triangle3DWithNormalsCollection
            Dim triangle As Triangle3DWithNormals
            Dim vertexDataStart As Int32
            Dim indexPosition As Int64

            Dim triangleIndex, vertexOffset, vertexSize As Int32

            Dim vertex1 As Vertex3DWithNormal, vertex2 As Vertex3DWithNormal, vertex3 As Vertex3DWithNormal
            Dim stream As ContiguousMemoryStream

            Dim triangleCount As Int32

            collection = _
                New Triangle3DWithNormalsCollection( _
                    Me.GetTriangleCount())

            ' The stream is built over the stored array, so a writer must have run.
            stream = Me.OpenBufferStream()

            stream.Seek(0, SeekOrigin.Begin)

            ' vertices follow the facets
            vertexDataStart = Me.GetTriangleCount() * 3 * m_IndexFormat
            ' The stride is fixed at 48, so this reader assumes the buffer came from a *WithNormals
            ' overload, where each vertex holds a normal.
            vertexSize = 48

            triangleCount = Me.GetTriangleCount()

            For triangleIndex = 1 To triangleCount

                ' Example: at width 2 with 100 triangles, an index of 5 gives 5 * 48 = 240 and a
                ' seek to byte 840.
                vertexOffset = Me.ReadValue(stream, m_IndexFormat) * vertexSize
                indexPosition = stream.Position
                stream.Seek(vertexDataStart + vertexOffset, SeekOrigin.Begin)

                ' The six doubles come in writer order: X, Y, Z, Xn, Yn, Zn.
                vertex1 = _
                    New Vertex3DWithNormal( _
                        stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), _
                        stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())

                stream.Seek(indexPosition, SeekOrigin.Begin)

                vertexOffset = Me.ReadValue(stream, m_IndexFormat) * vertexSize
                indexPosition = stream.Position
                stream.Seek(vertexDataStart + vertexOffset, SeekOrigin.Begin)

                vertex2 = _
                    New Vertex3DWithNormal( _
                        stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), _
                        stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())

                stream.Seek(indexPosition, SeekOrigin.Begin)

                vertexOffset = Me.ReadValue(stream, m_IndexFormat) * vertexSize
                indexPosition = stream.Position
                stream.Seek(vertexDataStart + vertexOffset, SeekOrigin.Begin)

                vertex3 = _
                    New Vertex3DWithNormal( _
                        stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), _
                        stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())

                ' Returning to the saved position puts the stream on the next triangle's first
                ' index.
                stream.Seek(indexPosition, SeekOrigin.Begin)

                triangle = _
                    New Triangle3DWithNormals( _
                           vertex1, vertex2, vertex3)

                collection.Add(triangle)
            Next

            Return collection
        End Function


        ''' <summary>
        ''' The caller supplies indices with room for GetTriangleCount() * 3 entries and coordinates with
        ''' room for GetVertexCount() * 3 doubles. Normals, when stored, are read past and discarded.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedMesh(ByRef vertexCount As Int32, coordinates() As Double, indices() As Integer)

            Dim index, coordinateIndex As Int32
            Dim stream As ContiguousMemoryStream

            ' vertexCount is returned from the stored count, so callers can read how many
            ' coordinates were filled.
            vertexCount = Me.GetVertexCount()

            stream = Me.OpenBufferStream()
            ' Facets start at byte 0, so reading begins there.
            stream.Seek(0, SeekOrigin.Begin)

            ' read facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' Each index is read at m_IndexFormat bytes and stored in an Integer slot.
                indices(index) = Me.ReadValue(stream, m_IndexFormat)
            Next

            ' read vertices
            If Me.HasNormals() Then

                ' coordinateIndex is a separate cursor, because the output holds three doubles per
                ' vertex while the stream holds six.
                coordinateIndex = 0

                ' The loop runs once per stored vertex.
                For index = 1 To Me.GetVertexCount()

                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex = coordinateIndex + 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex = coordinateIndex + 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex = coordinateIndex + 1

                    ' skip the normal
                    stream.ReadDouble()
                    stream.ReadDouble()
                    stream.ReadDouble()
                Next
            Else

                ' Without normals the vertex block is already flat X, Y, Z, so it is copied
                ' straight into coordinates.
                For index = 0 To Me.GetVertexCount() * 3 - 1
                    coordinates(index) = stream.ReadDouble()
                Next
            End If
        End Sub


        ''' <summary>
        ''' This reads six doubles per vertex, so it assumes a buffer with normals. Coordinates and
        ''' normals each need room for GetVertexCount() * 3 doubles.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedMeshWithNormals(ByRef vertexCount As Int32, coordinates() As Double, normals() As Double, indices() As Integer)

            Dim index As Int32
            Dim stream As ContiguousMemoryStream

            ' vertexCount is returned from the stored count.
            vertexCount = Me.GetVertexCount()

            stream = Me.OpenBufferStream()
            stream.Seek(0, SeekOrigin.Begin)

            ' read facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' Facet indices are read at m_IndexFormat bytes each.
                indices(index) = Me.ReadValue(stream, m_IndexFormat)
            Next

            ' read coordinates and normals
            For index = 0 To Me.GetVertexCount() * 3 - 1 Step 3

                ' index steps by 3 and serves both arrays, since each holds three doubles per
                ' vertex. Example: vertex 2 fills coordinates(6..8) and normals(6..8).
                coordinates(index) = stream.ReadDouble()
                coordinates(index + 1) = stream.ReadDouble()
                coordinates(index + 2) = stream.ReadDouble()

                normals(index) = stream.ReadDouble()
                normals(index + 1) = stream.ReadDouble()
                normals(index + 2) = stream.ReadDouble()
            Next
        End Sub


        ''' <summary>
        ''' Copies each vertex as six doubles in stored order (position, then normal). vertexData
        ''' needs GetVertexCount() * 6 entries.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadVertexData(ByRef vertexCount As Int32, vertexData() As Double, indices() As Integer)

            Dim index As Int32
            Dim stream As ContiguousMemoryStream

            ' vertexCount is returned from the stored count.
            vertexCount = Me.GetVertexCount()

            stream = Me.OpenBufferStream()
            stream.Seek(0, SeekOrigin.Begin)

            ' read facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' Facet indices are read at m_IndexFormat bytes each.
                indices(index) = Me.ReadValue(stream, m_IndexFormat)
            Next

            ' read coordinates followed by normals
            For index = 0 To Me.GetVertexCount() * 6 - 1 Step 6

                ' The output matches the buffer's vertex block, so vertex i starts at vertexData(i
                ' * 6).
                vertexData(index) = stream.ReadDouble()
                vertexData(index + 1) = stream.ReadDouble()
                vertexData(index + 2) = stream.ReadDouble()
                vertexData(index + 3) = stream.ReadDouble()
                vertexData(index + 4) = stream.ReadDouble()
                vertexData(index + 5) = stream.ReadDouble()
            Next
        End Sub


        ''' <summary>
        ''' Like ReadIndexedMesh, plus the secondary indices, which are read at the m_SubmeshIndexFormat width once
        ''' the vertex block has been passed.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedSubmesh(ByRef vertexCount As Int32, ByRef secondaryIndexCount As Int32, coordinates() As Double, indices() As Integer, secondaryIndices() As Integer)

            Dim index, coordinateIndex As Int32
            Dim stream As ContiguousMemoryStream

            ' Both counts are returned from stored state before any bytes are read.
            vertexCount = Me.GetVertexCount()
            secondaryIndexCount = Me.GetSkippedCount()

            stream = Me.OpenBufferStream()
            stream.Seek(0, SeekOrigin.Begin)

            ' read facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' The facets must be read first, because they decide where the vertex block
                ' starts.
                indices(index) = Me.ReadValue(stream, m_IndexFormat)
            Next

            ' read vertices
            If Me.HasNormals() Then

                ' A separate cursor packs three doubles per vertex while the stream advances six.
                coordinateIndex = 0

                For index = 1 To Me.GetVertexCount()

                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex = coordinateIndex + 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex = coordinateIndex + 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex = coordinateIndex + 1

                    ' skip the normal
                    stream.ReadDouble()
                    stream.ReadDouble()
                    stream.ReadDouble()
                Next
            Else

                ' Without normals the block is copied straight across as flat X, Y, Z.
                For index = 0 To Me.GetVertexCount() * 3 - 1
                    coordinates(index) = stream.ReadDouble()
                Next
            End If

            ' read secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' Reading resumes right after the vertex block, at m_SubmeshIndexFormat bytes
                ' each. The loops above must have moved the stream exactly past the facets and
                ' vertices.
                secondaryIndices(index) = Me.ReadValue(stream, m_SubmeshIndexFormat)
            Next
        End Sub


        ''' <summary>
        ''' Like ReadVertexData, plus the secondary indices. vertexData needs GetVertexCount() * 6 entries
        ''' and secondaryIndices needs GetSkippedCount().
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadIndexedSubmeshWithNormals(ByRef vertexCount As Int32, ByRef secondaryIndexCount As Int32, vertexData() As Double, indices() As Integer, secondaryIndices() As Integer)

            Dim index As Int32
            Dim stream As ContiguousMemoryStream

            ' Both counts are returned from stored state.
            vertexCount = Me.GetVertexCount()
            secondaryIndexCount = Me.GetSkippedCount()

            stream = Me.OpenBufferStream()
            stream.Seek(0, SeekOrigin.Begin)

            ' read facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' Facet indices are read at m_IndexFormat bytes each.
                indices(index) = Me.ReadValue(stream, m_IndexFormat)
            Next

            ' read coordinates followed by normals
            For index = 0 To Me.GetVertexCount() * 6 - 1 Step 6

                ' Vertex i fills vertexData(i * 6) through vertexData(i * 6 + 5).
                vertexData(index) = stream.ReadDouble()
                vertexData(index + 1) = stream.ReadDouble()
                vertexData(index + 2) = stream.ReadDouble()
                vertexData(index + 3) = stream.ReadDouble()
                vertexData(index + 4) = stream.ReadDouble()
                vertexData(index + 5) = stream.ReadDouble()
            Next

            ' read secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' The secondary indices follow the vertex block.
                secondaryIndices(index) = Me.ReadValue(stream, m_SubmeshIndexFormat)
            Next
        End Sub


        ''' <summary>
        ''' Like ReadIndexedMeshWithNormals, plus the secondary indices at the m_SubmeshIndexFormat width.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadMixedIndexedMesh(ByRef vertexCount As Int32, ByRef secondaryIndexCount As Int32, coordinates() As Double, normals() As Double, indices() As Integer, _
                               secondaryIndices() As Integer)

            Dim index As Int32
            Dim stream As ContiguousMemoryStream

            ' Both counts are returned from stored state.
            vertexCount = Me.GetVertexCount()
            secondaryIndexCount = Me.GetSkippedCount()

            stream = Me.OpenBufferStream()
            stream.Seek(0, SeekOrigin.Begin)

            ' read facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' Facet indices are read at m_IndexFormat bytes each.
                indices(index) = Me.ReadValue(stream, m_IndexFormat)
            Next

            ' read coordinates and normals
            For index = 0 To Me.GetVertexCount() * 3 - 1 Step 3

                ' One step of 3 fills matching slots in coordinates and normals.
                coordinates(index) = stream.ReadDouble()
                coordinates(index + 1) = stream.ReadDouble()
                coordinates(index + 2) = stream.ReadDouble()

                normals(index) = stream.ReadDouble()
                normals(index + 1) = stream.ReadDouble()
                normals(index + 2) = stream.ReadDouble()
            Next

            ' read secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' The secondary indices follow the vertex block at their own width.
                secondaryIndices(index) = Me.ReadValue(stream, m_SubmeshIndexFormat)
            Next
        End Sub


        ''' <summary>
        ''' Reaches the secondary indices by reading through the facets and then six doubles per
        ''' vertex, so it assumes a buffer with normals. Only secondaryIndices is filled.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReadSubmeshIndices(ByRef secondaryIndexCount As Int32, secondaryIndices() As Integer)

            Dim index As Int32
            Dim stream As ContiguousMemoryStream

            secondaryIndexCount = Me.GetSkippedCount()

            ' With no secondary indices the method returns before opening a stream, and
            ' secondaryIndices is left untouched.
            If secondaryIndexCount = 0 Then Return

            stream = Me.OpenBufferStream()
            stream.Seek(0, SeekOrigin.Begin)

            ' skip facets
            For index = 0 To Me.GetTriangleCount() * 3 - 1
                ' The value is discarded. The call only moves the stream past one facet index.
                Me.ReadValue(stream, m_IndexFormat)
            Next

            ' skip vertices
            For index = 0 To Me.GetVertexCount() * 6 - 1 Step 6

                ' Six doubles per vertex are read and discarded to pass the vertex block.
                stream.ReadDouble()
                stream.ReadDouble()
                stream.ReadDouble()
                stream.ReadDouble()
                stream.ReadDouble()
                stream.ReadDouble()
            Next

            ' read secondary indices
            For index = 0 To Me.GetSkippedCount() - 1
                ' Each index is read at the secondary width.
                secondaryIndices(index) = Me.ReadValue(stream, m_SubmeshIndexFormat)
            Next
        End Sub

#End Region


        ''' <summary>
        ''' Keeps the written bytes in EFZYdMCNBu, choosing by whether the stream's length reached
        ''' the capacity it was allocated with.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Sub StoreBuffer(ByVal stream As ContiguousMemoryStream)

            ' keep the buffer itself when it is filled exactly
            If stream.Capacity <> stream.Length Then
                ' Taken when fewer bytes were written than allocated. Example: 10 triangles at
                ' width 2 with 2 dropped leave 48 of the 60 facet bytes allocated.
                Me.EFZYdMCNBu = stream.ToArray()
            Else
                ' Taken when the stream was filled exactly to its allocated capacity.
                Me.EFZYdMCNBu = stream.GetBuffer()
            End If
        End Sub


        ''' <summary>
        ''' Wraps the stored array from offset 0 over its whole Length, so readers see exactly what
        ''' StoreBuffer kept. Each reader gets its own stream and position.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function OpenBufferStream() As ContiguousMemoryStream

            Dim stream As ContiguousMemoryStream

            stream = _
                New ContiguousMemoryStream( _
                        DirectCast(Me.EFZYdMCNBu, Byte()), _
                        0, _
                        DirectCast(Me.EFZYdMCNBu, Array).Length)

            ' Every reader starts at byte 0, where the facet block begins.
            stream.Position = 0

            Return stream
        End Function


        ''' <summary>
        ''' Drops iwqYBGJQKW and the stored buffer. Only the first call does anything.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub Close()

            ' Once NwbYHAHgyY is set, later calls return at once.
            If Me.NwbYHAHgyY Then Return

            Me.iwqYBGJQKW = Nothing
            Me.EFZYdMCNBu = Nothing
            ' The flag is set only after both fields are cleared.
            Me.NwbYHAHgyY = True
        End Sub


    End Class

End Namespace
