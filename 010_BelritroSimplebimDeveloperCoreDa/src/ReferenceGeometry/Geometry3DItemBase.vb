' Written for part 010 from its callers (Actor3D.Geometry.vb, Geometry3DLeafNode, ReferenceGeometryCollection,
' Geometry3DNodeCollection's GeometryCreator): the stored mesh of one 3D geometry item. The first commit
' names the item under several storage kinds (array, compressed, native) but holds the code of none,
' so every kind keeps the same plain arrays: vertices (x, y, z, followed by nx, ny, nz when the geometry
' has normals), triangle indices, and faces as loops of vertex indices, each loop closed by -1. Faces
' index their own face vertices when those are given, else the vertices.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace ReferenceGeometry
    ''' <summary>
    ''' Every way of setting a mesh ends in Store: the SetGeometry overloads, the triangle lists and
    ''' the ITriangleStorage calls. Store copies the caller's arrays and sets the counts, and every
    ''' reader then walks those copies by Stride, so the normals flag must always match the vertex
    ''' array it describes. ReadBinary fills the same fields straight from a stream.
    ''' </summary>
    Friend MustInherit Class Geometry3DItemBase
        Implements ISerializable3DItem, Geometry.ITriangleStorage, IGeometryStorage, IArrayGeometry

        ''' <summary>
        ''' Set through KeyValue, SetKeyValue or by whoever calls ReadBinary; WriteBinary writes it
        ''' first.
        ''' </summary>
        Private m_keyValue As Integer
        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so Length and For Each work on an item
        ''' that was never set; Close returns it to this state.
        ''' </summary>
        Private m_vertices As Double() = New Double() {}
        ''' <summary>
        ''' Counts vertices, not doubles: the array holds vertexCount times Stride values.
        ''' </summary>
        Private m_vertexCount As Integer
        Private m_hasNormals As Boolean
        ''' <summary>
        ''' Flat triangle list with three vertex indices per triangle, so triangle t uses entries
        ''' t*3 to t*3+2.
        ''' </summary>
        Private m_triangles As Integer() = New Integer() {}
        Private m_triangleCount As Integer
        ''' <summary>
        ''' Its Length is the number of face entries, -1 terminators included; no separate count is
        ''' kept.
        ''' </summary>
        Private m_faces As Integer() = New Integer() {}
        ''' <summary>
        ''' Nothing means the faces index m_vertices; FaceVertexCount and the face readers fall back
        ''' to them, and WriteBinary marks the case with -1.
        ''' </summary>
        Private m_faceVertices As Double()
        Private m_faceVertexCount As Integer
        ''' <summary>
        ''' Either given by the caller or computed from the vertices, when Store gets none and
        ''' whenever ReadBinary runs.
        ''' </summary>
        Private m_aabb As AxisAlignedBoundingBox
        ''' <summary>
        ''' Only handed back by StorageLongHashCode and written to the stream; 0 when the geometry
        ''' was set without one.
        ''' </summary>
        Private m_hashCode As Long

#Region "Key and state"
        ''' <summary>
        ''' Reads and writes the same field as SetKeyValue and GetKeyValue.
        ''' </summary>
        Friend Property KeyValue As Integer
            Get
                Return m_keyValue
            End Get
            Set(value As Integer)
                m_keyValue = value
            End Set
        End Property

        Friend Sub SetKeyValue(keyValue As Integer)
            m_keyValue = keyValue
        End Sub

        ''' <summary>
        ''' Same flag as HasNormals; both read m_hasNormals.
        ''' </summary>
        Friend ReadOnly Property VerticiesHaveNormals As Boolean
            Get
                Return m_hasNormals
            End Get
        End Property

        Public ReadOnly Property HasNormals As Boolean Implements ISerializable3DItem.HasNormals
            Get
                Return m_hasNormals
            End Get
        End Property

        ''' <summary>
        ''' An item is valid once it holds at least one triangle.
        ''' </summary>
        Friend Function IsValid() As Boolean
            ' An item with vertices but no triangles counts as invalid, and so does one after
            ' Close.
            Return m_triangleCount > 0
        End Function

        Friend ReadOnly Property AABB As AxisAlignedBoundingBox
            Get
                Return m_aabb
            End Get
        End Property

        ''' <summary>
        ''' Changed only by Register and Unregister, one step at a time.
        ''' </summary>
        Private m_actorReferenceCount As Integer

        ''' <summary>
        ''' The number of actors using this item (Register adds one, Unregister takes one off).
        ''' </summary>
        Friend ReadOnly Property ActorReferenceCount As Integer
            Get
                Return m_actorReferenceCount
            End Get
        End Property

        Friend Sub Register()
            m_actorReferenceCount += 1
        End Sub

        Friend Sub Unregister()
            m_actorReferenceCount -= 1
        End Sub

        ''' <summary>
        ''' Drops the arrays once no actor uses the item any more.
        ''' </summary>
        Friend Sub Close()
            ' Empty arrays instead of Nothing keep Length-based members such as FaceIndiciesCount
            ' working after closing. The normals flag, box, hash and key are left as they were.
            m_vertices = New Double() {}
            m_triangles = New Integer() {}
            m_faces = New Integer() {}
            ' With the face vertices gone, FaceVertexCount falls back to the vertex count, which
            ' is now zero.
            m_faceVertices = Nothing
            m_vertexCount = 0
            m_triangleCount = 0
            m_faceVertexCount = 0
        End Sub

        ''' <summary>
        ''' Returns the hash passed to Store or read by ReadBinary, not one computed from the
        ''' arrays.
        ''' </summary>
        Friend Function StorageLongHashCode() As Long
            Return m_hashCode
        End Function

        Public ReadOnly Property TriangleCount As Integer Implements ISerializable3DItem.TriangleCount
            Get
                Return m_triangleCount
            End Get
        End Property

        Public ReadOnly Property VertexCount As Integer Implements ISerializable3DItem.VertexCount
            Get
                Return m_vertexCount
            End Get
        End Property

        Public ReadOnly Property FaceVertexCount As Integer Implements ISerializable3DItem.FaceVertexCount
            Get
                ' Without separate face vertices the faces index the ordinary vertices, so their
                ' count serves as the face vertex count; e.g. 8 vertices and no face vertices give
                ' 8.
                Return If(m_faceVertices Is Nothing, m_vertexCount, m_faceVertexCount)
            End Get
        End Property

        Public ReadOnly Property FaceNormalCount As Integer Implements ISerializable3DItem.FaceNormalCount
            Get
                ' One normal per face vertex when the vertices carry normals, otherwise none.
                Return If(m_hasNormals, FaceVertexCount, 0)
            End Get
        End Property

        Public ReadOnly Property FaceIndiciesCount As Integer Implements ISerializable3DItem.FaceIndiciesCount
            Get
                ' Counts entries including the -1 loop ends; e.g. one quad and one triangle give
                ' 4+1+3+1 = 9.
                Return m_faces.Length
            End Get
        End Property

        Private ReadOnly Property Stride As Integer
            Get
                ' Doubles per vertex: x, y, z, plus nx, ny, nz when normals are stored, so vertex
                ' i starts at i*Stride. Store and every reader depend on the flag being set first.
                Return If(m_hasNormals, 6, 3)
            End Get
        End Property
#End Region

#Region "Setting the geometry"
        ''' <summary>
        ''' Keeps copies of the first vertexCount vertices, triangleCount triangles, faceCount face
        ''' entries and faceVertexCount face vertices. Without a box one is computed from the vertices.
        ''' </summary>
        Private Sub Store(vertices As Double(), triangles As Integer(), faces As Integer(), faceVertices As Double(),
                          vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVertexCount As Integer,
                          hasNormals As Boolean, aabb As AxisAlignedBoundingBox?, hashCode As Long)
            ' The flag goes first because Stride, used just below to size the copies, reads it.
            m_hasNormals = hasNormals
            m_vertexCount = vertexCount
            ' Takes vertexCount*Stride doubles; e.g. 4 vertices with normals copy 24. A shorter
            ' source gives a shorter copy, since CopyOf cuts to the source length.
            m_vertices = CopyOf(vertices, vertexCount * Stride)
            m_triangleCount = triangleCount
            ' Three indices per triangle; e.g. 2 triangles copy 6 entries.
            m_triangles = CopyOf(triangles, triangleCount * 3)
            ' faceCount is the number of face entries, terminators included, not the number of
            ' loops.
            m_faces = CopyOf(faces, faceCount)
            m_faceVertexCount = faceVertexCount
            ' Face vertices use the same stride as the vertices, so they must carry normals
            ' exactly when the vertices do.
            m_faceVertices = If(faceVertices Is Nothing, Nothing, CopyOf(faceVertices, faceVertexCount * Stride))
            ' The box is computed only after the vertex fields above are set, because ComputeAABB
            ' reads them.
            m_aabb = If(aabb.HasValue, aabb.Value, ComputeAABB())
            m_hashCode = hashCode
        End Sub

        ''' <summary>
        ''' A Nothing source gives an empty array, and count is capped at the source length; e.g.
        ''' count 9 on a 12-element source copies the first 9, and count 20 copies all 12.
        ''' </summary>
        Private Shared Function CopyOf(Of T)(source As T(), count As Integer) As T()
            If source Is Nothing Then Return New T() {}
            ' The upper bound is count-1, so a count of 0 gives an empty array.
            Dim result(System.Math.Min(count, source.Length) - 1) As T
            Array.Copy(source, result, result.Length)
            Return result
        End Function

        Private Function ComputeAABB() As AxisAlignedBoundingBox
            ' With no vertices the default box is returned rather than reading element 0.
            If m_vertexCount = 0 Then Return New AxisAlignedBoundingBox()
            Dim s As Integer = Stride
            Dim xMin, yMin, zMin As Double
            ' Seeds the bounds with vertex 0 so the loop can start at 1; e.g. vertices (1,5,0) and
            ' (3,2,4) give min (1,2,0) and max (3,5,4).
            xMin = m_vertices(0) : yMin = m_vertices(1) : zMin = m_vertices(2)
            Dim xMax As Double = xMin, yMax As Double = yMin, zMax As Double = zMin
            For i As Integer = 1 To m_vertexCount - 1
                ' Reading at i*Stride skips the normal values when present, so only positions
                ' widen the box.
                xMin = System.Math.Min(xMin, m_vertices(i * s)) : xMax = System.Math.Max(xMax, m_vertices(i * s))
                yMin = System.Math.Min(yMin, m_vertices(i * s + 1)) : yMax = System.Math.Max(yMax, m_vertices(i * s + 1))
                zMin = System.Math.Min(zMin, m_vertices(i * s + 2)) : zMax = System.Math.Max(zMax, m_vertices(i * s + 2))
            Next
            Return New AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, yMax, zMax)
        End Function

        ''' <summary>
        ''' Overloads without a box pass Nothing, so Store computes one; those with a box keep it as
        ''' given. Those without a hash store 0. All of these set hasNormals False, so the arrays
        ''' must hold three doubles per vertex.
        ''' </summary>
        Friend Sub SetGeometry(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer)
            Store(vertices, triangles, Nothing, Nothing, vertexCount, triangleCount, 0, 0, False, Nothing, 0)
        End Sub
        Friend Sub SetGeometry(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Store(vertices, triangles, Nothing, Nothing, vertexCount, triangleCount, 0, 0, False, aabb, hashcode)
        End Sub
        Friend Sub SetGeometry(vertices() As Double, triangles() As Integer, faces() As Integer, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Store(vertices, triangles, faces, Nothing, vertexCount, triangleCount, faceCount, 0, False, aabb, hashcode)
        End Sub
        Friend Sub SetGeometry(vertices() As Double, triangles() As Integer, faces() As Integer, faceVertices() As Double, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVerticesCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Store(vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, False, aabb, hashcode)
        End Sub
        ''' <summary>
        ''' Like SetGeometry, but vertices and faceVertices are read as six doubles per vertex
        ''' (position, then normal).
        ''' </summary>
        Friend Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer)
            Store(vertices, triangles, Nothing, Nothing, vertexCount, triangleCount, 0, 0, True, Nothing, 0)
        End Sub
        Friend Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Store(vertices, triangles, Nothing, Nothing, vertexCount, triangleCount, 0, 0, True, aabb, hashcode)
        End Sub
        Friend Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, faces() As Integer, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Store(vertices, triangles, faces, Nothing, vertexCount, triangleCount, faceCount, 0, True, aabb, hashcode)
        End Sub
        Friend Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, faces() As Integer, faceVertices() As Double, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVerticesCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Store(vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, True, aabb, hashcode)
        End Sub

        ''' <summary>
        ''' Each triangle brings its own three vertices; equal vertices are not merged.
        ''' </summary>
        Friend Sub AddTriangleList(triangles As IEnumerable(Of Triangle3D), count As Integer)
            ' count only sizes the list; the stored triangle count comes from what the enumeration
            ' yields.
            Dim vertices As New List(Of Double)(count * 9)
            For Each t As Triangle3D In triangles
                ' No merging: two triangles yield 18 doubles, 6 vertices and indices 0 to 5.
                For Each v As Vertex3D In {t.Vertex1, t.Vertex2, t.Vertex3}
                    vertices.AddRange({v.X, v.Y, v.Z})
                Next
            Next
            ' Dividing the double count by 3 gives the vertex count, and by 9 the triangle count;
            ' e.g. 18 doubles give 6 vertices and 2 triangles.
            Store(vertices.ToArray(), SequentialIndices(vertices.Count \ 3), Nothing, Nothing, vertices.Count \ 3, vertices.Count \ 9, 0, 0, False, Nothing, 0)
        End Sub

        Friend Sub AddTriangleWithNormalsList(triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer)
            ' Six doubles per vertex and three vertices per triangle make 18 doubles per triangle,
            ' hence a capacity of triangleCount*18.
            Dim vertices As New List(Of Double)(triangleCount * 18)
            For Each t As Triangle3DWithNormals In triangles
                For Each v As Vertex3DWithNormal In {t.Vertex1, t.Vertex2, t.Vertex3}
                    vertices.AddRange({v.X, v.Y, v.Z, v.Xn, v.Yn, v.Zn})
                Next
            Next
            ' At 18 doubles per triangle, n doubles give n\6 vertices and n\18 triangles, and the
            ' item is flagged as having normals.
            Store(vertices.ToArray(), SequentialIndices(vertices.Count \ 6), Nothing, Nothing, vertices.Count \ 6, vertices.Count \ 18, 0, 0, True, Nothing, 0)
        End Sub

        ''' <summary>
        ''' Makes 0, 1, ..., count-1, so each unmerged vertex serves exactly one triangle corner; a
        ''' count of 0 gives an empty array.
        ''' </summary>
        Private Shared Function SequentialIndices(count As Integer) As Integer()
            Dim result(count - 1) As Integer
            For i As Integer = 0 To count - 1
                result(i) = i
            Next
            Return result
        End Function

        ''' <summary>
        ''' The AddTriangles overloads pass interleavedNormals False, so AddMesh reads three doubles
        ''' per vertex.
        ''' </summary>
        Private Sub AddTriangles(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer) Implements Geometry.ITriangleStorage.AddTriangles
            AddMesh(vertices, indices, Nothing, Nothing, vertexCount, indexCount, 0, False, Nothing, 0)
        End Sub
        Private Sub AddTriangles(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer,
                                 aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddTriangles
            AddMesh(vertices, indices, Nothing, Nothing, vertexCount, indexCount, 0, False, aabb, aabbHash)
        End Sub
        Private Sub AddTriangles(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexCount As Integer, indexCount As Integer,
                                 indexCountAlt As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddTriangles
            AddMesh(vertices, indices, Nothing, Nothing, vertexCount, indexCount, 0, False, aabb, aabbHash)
        End Sub
        Private Sub AddTriangles(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexNormals As Double(),
                                 vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer, normalCount As Integer,
                                 aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddTriangles
            ' Normals are kept only when normalCount is positive; otherwise vertexNormals is
            ' dropped and the item has no normals.
            AddMesh(vertices, indices, Nothing, If(normalCount > 0, vertexNormals, Nothing), vertexCount, indexCount, 0, False, aabb, aabbHash)
        End Sub
        ''' <summary>
        ''' These AddPolyFaces overloads pass interleavedNormals True, so AddMesh reads six doubles
        ''' per vertex and flags the item as having normals.
        ''' </summary>
        Private Sub AddPolyFaces(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer) Implements Geometry.ITriangleStorage.AddPolyFaces
            AddMesh(vertices, indices, Nothing, Nothing, vertexCount, indexCount, 0, True, Nothing, 0)
        End Sub
        Private Sub AddPolyFaces(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer,
                                 aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddPolyFaces
            AddMesh(vertices, indices, Nothing, Nothing, vertexCount, indexCount, 0, True, aabb, aabbHash)
        End Sub
        Private Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexCount As Integer, indexCount As Integer,
                                 indexCountAlt As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddPolyFaces
            AddMesh(vertices, indices, Nothing, Nothing, vertexCount, indexCount, 0, True, aabb, aabbHash)
        End Sub
        Private Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexNormals As Double(),
                                 vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer, normalCount As Integer,
                                 aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddPolyFaces
            ' Here the vertices count as interleaved exactly when no separate normals array is
            ' passed.
            AddMesh(vertices, indices, Nothing, If(normalCount > 0, vertexNormals, Nothing), vertexCount, indexCount, 0, vertexNormals Is Nothing, aabb, aabbHash)
        End Sub
        Private Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), polyFaceIndices As Integer(),
                                 vertexNormals As Double(), vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer,
                                 polyFaceCount As Integer, normalCount As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long) Implements Geometry.ITriangleStorage.AddPolyFaces
            ' Of all the add methods, only this overload passes face loops on: polyFaceCount
            ' entries of polyFaceIndices.
            AddMesh(vertices, indices, polyFaceIndices, If(normalCount > 0, vertexNormals, Nothing), vertexCount, indexCount, polyFaceCount, vertexNormals Is Nothing, aabb, aabbHash)
        End Sub

        ''' <summary>
        ''' Takes a mesh as the geometry kernel hands it: vertices (with normals interleaved when
        ''' interleavedNormals, else xyz with the normals, three per vertex, in vertexNormals when
        ''' given), triangleCount triangles, and face loops. The kernel's line/point indices are not
        ''' kept. A vertex count larger than the array holds is cut to what it holds.
        ''' </summary>
        Private Sub AddMesh(vertices As Double(), triangles As Integer(), faces As Integer(), vertexNormals As Double(),
                            vertexCount As Integer, triangleCount As Integer, faceCount As Integer, interleavedNormals As Boolean,
                            aabb As AxisAlignedBoundingBox?, hashCode As Long)
            ' Stays the caller's array when no separate normals come; Store copies it in either
            ' case.
            Dim combined As Double() = vertices
            ' Caps the count at what the array holds; e.g. 10 claimed vertices over 24 interleaved
            ' doubles become 4.
            vertexCount = System.Math.Min(vertexCount, vertices.Length \ If(interleavedNormals, 6, 3))
            If vertexNormals IsNot Nothing Then
                ' Builds the six-per-vertex layout Store expects: the xyz of vertex i go to i*6
                ' and its normal to i*6+3; e.g. vertex 2 fills slots 12 to 17.
                ReDim combined(vertexCount * 6 - 1)
                For i As Integer = 0 To vertexCount - 1
                    Array.Copy(vertices, i * 3, combined, i * 6, 3)
                    Array.Copy(vertexNormals, i * 3, combined, i * 6 + 3, 3)
                Next
            End If
            ' The item has normals if they came interleaved or were merged in above.
            Store(combined, triangles, faces, Nothing, vertexCount, triangleCount, faceCount, 0,
                  interleavedNormals OrElse vertexNormals IsNot Nothing, aabb, hashCode)
        End Sub

        ''' <summary>
        ''' Like every add method here, it replaces the whole geometry through Store instead of
        ''' appending to it.
        ''' </summary>
        Private Sub AddTriangleEnumerable(triangles As IEnumerable(Of Triangle3D), count As Integer) Implements Geometry.ITriangleStorage.AddTriangleEnumerable
            AddTriangleList(triangles, count)
        End Sub

        Private Sub AddTrianglesWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), count As Integer) Implements Geometry.ITriangleStorage.AddTrianglesWithNormals
            AddTriangleWithNormalsList(triangles, count)
        End Sub

        ''' <summary>
        ''' Same value as KeyValue.
        ''' </summary>
        Friend Function GetKeyValue() As Integer Implements Geometry.ITriangleStorage.GetKeyValue
            Return m_keyValue
        End Function

        Friend Sub SetTriangles(triangles As IEnumerable(Of Triangle3D), count As Integer) Implements Geometry.ITriangleStorage.SetTriangles
            AddTriangleList(triangles, count)
        End Sub

        Friend Sub SetTriangles(triangles As IEnumerable(Of Triangle3DWithNormals), count As Integer) Implements Geometry.ITriangleStorage.SetTriangles
            AddTriangleWithNormalsList(triangles, count)
        End Sub

        ''' <summary>
        ''' Nothing is buffered: the arrays are complete once set.
        ''' </summary>
        Friend Sub Complete() Implements Geometry.ITriangleStorage.Complete
        End Sub
#End Region

#Region "Reading the geometry"
        Friend Function GetTriangles() As Triangle3DCollection
            ' Capacity is the triangle count; triangle t reads its corners from m_triangles at
            ' t*3, t*3+1 and t*3+2.
            Dim result As New Triangle3DCollection(m_triangleCount)
            For t As Integer = 0 To m_triangleCount - 1
                ' VertexAt steps by Stride, so positions come out right whether or not normals are
                ' stored; the normals themselves are not read.
                result.Add(New Triangle3D(VertexAt(m_triangles(t * 3)), VertexAt(m_triangles(t * 3 + 1)), VertexAt(m_triangles(t * 3 + 2))))
            Next
            Return result
        End Function

        Friend Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
            ' Corners come from VertexWithNormalAt, which always steps by six doubles, so this
            ' reads items that carry normals.
            Dim result As New Triangle3DWithNormalsCollection(m_triangleCount)
            For t As Integer = 0 To m_triangleCount - 1
                result.Add(New Triangle3DWithNormals(VertexWithNormalAt(m_triangles(t * 3)), VertexWithNormalAt(m_triangles(t * 3 + 1)), VertexWithNormalAt(m_triangles(t * 3 + 2))))
            Next
            Return result
        End Function

        Friend Function GetDecompressedTriangles() As Triangle3DCollection
            ' The arrays are held uncompressed, so this is the same as GetTriangles.
            Return GetTriangles()
        End Function

        Friend Function GetDecompressedTrianglesWithNormals() As Triangle3DWithNormalsCollection
            Return GetTrianglesWithNormals()
        End Function

        ''' <summary>
        ''' The arrays are always at hand; True when the vertices carry normals.
        ''' </summary>
        Friend Function LoadTriangles() As Boolean
            ' Nothing is loaded; callers get only the normals flag.
            Return m_hasNormals
        End Function

        Private Function VertexAt(index As Integer) As Vertex3D
            ' e.g. index 3 starts at 9 without normals and at 18 with them.
            Dim p As Integer = index * Stride
            Return New Vertex3D(m_vertices(p), m_vertices(p + 1), m_vertices(p + 2))
        End Function

        Private Function VertexWithNormalAt(index As Integer) As Vertex3DWithNormal
            ' Fixed stride of six: index 3 starts at 18, with its normal at 21 to 23.
            Dim p As Integer = index * 6
            Return New Vertex3DWithNormal(m_vertices(p), m_vertices(p + 1), m_vertices(p + 2), m_vertices(p + 3), m_vertices(p + 4), m_vertices(p + 5))
        End Function
#End Region

#Region "Filling caller arrays"
        ' The Fill methods pack several items into one buffer: vertexCount is the number of vertices
        ' already in the caller's arrays (and is advanced), faceIndiciesCount the number of face
        ' entries already written. Indices written are offset by the vertices already present.

        ''' <summary>
        ''' Vertices as stored (3 or 6 doubles each) and triangle indices.
        ''' </summary>
        Friend Sub FillTriangles(ByRef vertexCount As Integer, vertices() As Double, triangles() As Integer)
            ' Vertices go after the vertexCount vertices already in the buffer, at
            ' vertexCount*Stride; e.g. with 5 vertices present and normals stored, copying starts
            ' at 30.
            Array.Copy(m_vertices, 0, vertices, vertexCount * Stride, m_vertexCount * Stride)
            ' Indices are written from the start of triangles, each raised by vertexCount before
            ' it is advanced below; e.g. with 5 vertices already present, index 0 becomes 5.
            CopyIndices(m_triangles, triangles, 0, vertexCount)
            ' Advancing last keeps the offset used above equal to the count before this item.
            vertexCount += m_vertexCount
        End Sub

        Friend Sub FillInterleavedTrianglesWithNormals(ByRef vertexCount As Integer, vertices() As Double, triangles() As Integer)
            ' Stored vertices with normals are already interleaved, so this is just FillTriangles.
            FillTriangles(vertexCount, vertices, triangles)
        End Sub

        ''' <summary>
        ''' Positions and normals into two arrays of three doubles per vertex.
        ''' </summary>
        Friend Sub FillTrianglesWithNormals(ByRef vertexCount As Integer, vertices() As Double, normals() As Double, triangles() As Integer)
            ' Positions and normals each start at vertexCount*3 in their own arrays; SplitVertices
            ' reads six doubles per vertex, so the item needs normals.
            SplitVertices(m_vertices, m_vertexCount, vertices, normals, vertexCount * 3)
            CopyIndices(m_triangles, triangles, 0, vertexCount)
            vertexCount += m_vertexCount
        End Sub

        Friend Sub FillTrianglesAndFaces(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, triangles() As Integer, faces() As Integer)
            ' Faces are written before FillTriangles advances vertexCount, so face and triangle
            ' indices get the same offset; swapping the calls would shift the faces by this item's
            ' own vertex count.
            CopyIndices(m_faces, faces, faceIndiciesCount, vertexCount)
            ' Advanced by all entries, -1 terminators included, so the next item writes after
            ' them.
            faceIndiciesCount += m_faces.Length
            FillTriangles(vertexCount, vertices, triangles)
        End Sub

        Friend Sub FillInterleavedTrianglesAndFacesWithNormals(ByRef vertexCount As Integer, ByRef faceCount As Integer, vertices() As Double, triangles() As Integer, faces() As Integer)
            FillTrianglesAndFaces(vertexCount, faceCount, vertices, triangles, faces)
        End Sub

        Friend Sub FillTrianglesAndFacesWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, normals() As Double, triangles() As Integer, faces() As Integer)
            CopyIndices(m_faces, faces, faceIndiciesCount, vertexCount)
            faceIndiciesCount += m_faces.Length
            ' Same order as FillTrianglesAndFaces: faces first, then the call that advances
            ' vertexCount.
            FillTrianglesWithNormals(vertexCount, vertices, normals, triangles)
        End Sub

        ''' <summary>
        ''' Face vertices as stored (3 or 6 doubles each) and the face loops.
        ''' </summary>
        Friend Sub FillFaceArrays(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, faces() As Integer)
            ' If with two operands returns the first unless it is Nothing, so without separate
            ' face vertices the ordinary vertices are copied.
            Dim source As Double() = If(m_faceVertices, m_vertices)
            Array.Copy(source, 0, vertices, vertexCount * Stride, FaceVertexCount * Stride)
            CopyIndices(m_faces, faces, faceIndiciesCount, vertexCount)
            faceIndiciesCount += m_faces.Length
            ' Advanced by FaceVertexCount, which in both cases matches the number just copied.
            vertexCount += FaceVertexCount
        End Sub

        Private Shared Sub CopyIndices(source As Integer(), target As Integer(), start As Integer, offset As Integer)
            For i As Integer = 0 To source.Length - 1
                ' Negative entries are the -1 loop ends and are kept as they are; the others get
                ' the offset, e.g. {0,1,2,-1} with offset 10 becomes {10,11,12,-1}.
                target(start + i) = If(source(i) < 0, source(i), source(i) + offset)
            Next
        End Sub

        ''' <summary>
        ''' The xyz of vertex i go to start+i*3 in positions and its normal to the same place in
        ''' normals; e.g. start 6 puts vertex 1 at 9 to 11.
        ''' </summary>
        Private Shared Sub SplitVertices(source As Double(), count As Integer, positions As Double(), normals As Double(), start As Integer)
            For i As Integer = 0 To count - 1
                Array.Copy(source, i * 6, positions, start + i * 3, 3)
                Array.Copy(source, i * 6 + 3, normals, start + i * 3, 3)
            Next
        End Sub
#End Region

#Region "Handing out arrays"
        ''' <summary>
        ''' Face vertices (xyz only) and face loops as new arrays.
        ''' </summary>
        Friend Sub GetFaceArrays(ByRef faceVertices As Double(), ByRef faceIndices As Long()) Implements IGeometryStorage.GetFaceArrays
            ' Falls back to the ordinary vertices when no separate face vertices are stored.
            Dim source As Double() = If(m_faceVertices, m_vertices)
            Dim count As Integer = FaceVertexCount
            ReDim faceVertices(count * 3 - 1)
            For i As Integer = 0 To count - 1
                ' Takes the first three doubles of each Stride block, dropping normals when
                ' present.
                Array.Copy(source, i * Stride, faceVertices, i * 3, 3)
            Next
            ' Face entries are widened to Long; the -1 ends stay -1.
            faceIndices = Array.ConvertAll(m_faces, Function(f) CLng(f))
        End Sub

        ''' <summary>
        ''' Face vertices as stored (with normals when present) and face loops as new arrays.
        ''' </summary>
        Friend Sub GetFaceArraysWithNormals(ByRef faceVertices As Double(), ByRef faceIndices As Long()) Implements IGeometryStorage.GetFaceArraysWithNormals
            ' Copies FaceVertexCount*Stride doubles, so normals come along only when stored.
            faceVertices = CopyOf(If(m_faceVertices, m_vertices), FaceVertexCount * Stride)
            faceIndices = Array.ConvertAll(m_faces, Function(f) CLng(f))
        End Sub

        Friend Sub GetTriangleArrays(ByRef vertices As Double(), ByRef triangleIndices As Int32()) Implements IGeometryStorage.GetTriangleArrays
            ' Positions only, three per vertex, whatever the stored layout.
            ReDim vertices(m_vertexCount * 3 - 1)
            For i As Integer = 0 To m_vertexCount - 1
                Array.Copy(m_vertices, i * Stride, vertices, i * 3, 3)
            Next
            ' Copies the full index array.
            triangleIndices = CopyOf(m_triangles, m_triangles.Length)
        End Sub

        ''' <summary>
        ''' Vertices as stored and triangle indices, as new arrays.
        ''' </summary>
        Friend Sub AppendTriangleArraysWithNormals(ByRef vertices As Double(), ByRef triangleIndices As Int32()) Implements IGeometryStorage.AppendTriangleArraysWithNormals
            ' The caller's references are replaced by copies of the whole stored arrays, not added
            ' to.
            vertices = CopyOf(m_vertices, m_vertices.Length)
            triangleIndices = CopyOf(m_triangles, m_triangles.Length)
        End Sub

        Friend Sub AppendFaceArraysWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices As Double(), faceIndices As Int32()) Implements IGeometryStorage.AppendFaceArraysWithNormals
            ' Same as FillFaceArrays: face vertices as stored go after vertexCount, and face loops
            ' after faceIndiciesCount.
            FillFaceArrays(vertexCount, faceIndiciesCount, vertices, faceIndices)
        End Sub

        Friend Sub AppendTriangleAndFaceArraysWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices As Double(), normals As Double(), triangles As Integer(), faceIndices As Integer()) Implements IGeometryStorage.AppendTriangleAndFaceArraysWithNormals, IArrayGeometry.AppendTriangleAndFaceArraysWithNormals
            FillTrianglesAndFacesWithNormals(vertexCount, faceIndiciesCount, vertices, normals, triangles, faceIndices)
        End Sub

        Friend Function GetUniqueVertexCountWithNormals() As Integer Implements IGeometryStorage.GetUniqueVertexCountWithNormals
            ' Counts distinct values as the default equality of Vertex3DWithNormal sees them,
            ' reading six doubles per vertex.
            Dim unique As New HashSet(Of Vertex3DWithNormal)
            For i As Integer = 0 To m_vertexCount - 1
                unique.Add(VertexWithNormalAt(i))
            Next
            Return unique.Count
        End Function

        ''' <summary>
        ''' Single-precision vertices and normals, transformed by transformation (when given) and moved
        ''' by -offset; faceIndices are the face loops.
        ''' </summary>
        Friend Sub GetTriangleAndFaceArraysWithNormals(transformation As Double(), offset As Vector3, ByRef vertices As Single(), ByRef normals As Single(),
                                                       ByRef triangleIndices As UInteger(), ByRef faceIndices As Int32()) Implements IGeometryStorage.GetTriangleAndFaceArraysWithNormals
            ' Without a transformation the matrix stays Nothing, and the points are only moved by
            ' offset.
            Dim matrix As Matrix4 = If(transformation Is Nothing, Nothing, New Matrix4(transformation))
            ReDim vertices(m_vertexCount * 3 - 1)
            ReDim normals(m_vertexCount * 3 - 1)
            For i As Integer = 0 To m_vertexCount - 1
                Dim p As New Vector3(m_vertices(i * Stride), m_vertices(i * Stride + 1), m_vertices(i * Stride + 2))
                ' Items without normals get zero normals.
                Dim n As New Vector3(0, 0, 0)
                If m_hasNormals Then n = New Vector3(m_vertices(i * 6 + 3), m_vertices(i * 6 + 4), m_vertices(i * 6 + 5))
                If matrix IsNot Nothing Then
                    p = p * matrix
                    ' Normals turn with the matrix but do not move: the translation is taken off again.
                    n = n * matrix - New Vector3(0, 0, 0) * matrix
                End If
                ' The offset is subtracted after transforming, so it is given in transformed
                ' coordinates; e.g. a point at (1000, 5, 0) with offset (1000, 0, 0) becomes (0,
                ' 5, 0) before narrowing.
                If offset IsNot Nothing Then p = p - offset
                ' CSng narrows each coordinate to single precision.
                vertices(i * 3) = CSng(p.mX) : vertices(i * 3 + 1) = CSng(p.mY) : vertices(i * 3 + 2) = CSng(p.mZ)
                normals(i * 3) = CSng(n.mX) : normals(i * 3 + 1) = CSng(n.mY) : normals(i * 3 + 2) = CSng(n.mZ)
            Next
            ' CUInt throws on a negative value, so every triangle index must be non-negative here.
            triangleIndices = Array.ConvertAll(m_triangles, Function(t) CUInt(t))
            ' Face loops keep their -1 ends as Int32.
            faceIndices = CopyOf(m_faces, m_faces.Length)
        End Sub
#End Region

#Region "Stream"
        ''' <summary>
        ''' Key, normals flag, then the vertex, triangle, face and face vertex arrays, each with its
        ''' length; the same order ReadBinary reads (the key is read by the caller).
        ''' </summary>
        Friend Sub WriteBinary(writer As StreamSectionWriter)
            ' The key goes first, though ReadBinary does not read it; its caller takes it from the
            ' stream first.
            writer.WriteInt32(m_keyValue)
            writer.WriteBoolean(m_hasNormals)
            writer.WriteInt32(m_vertexCount)
            ' Every stored double is written, three or six per vertex as the flag says.
            For Each value As Double In m_vertices : writer.WriteDouble(value) : Next
            writer.WriteInt32(m_triangleCount)
            For Each value As Integer In m_triangles : writer.WriteInt32(value) : Next
            writer.WriteInt32(m_faces.Length)
            For Each value As Integer In m_faces : writer.WriteInt32(value) : Next
            ' -1 marks that there are no separate face vertices, and ReadBinary maps it back to
            ' Nothing; 0 would mean an empty face vertex array.
            writer.WriteInt32(If(m_faceVertices Is Nothing, -1, m_faceVertexCount))
            If m_faceVertices IsNot Nothing Then
                For Each value As Double In m_faceVertices : writer.WriteDouble(value) : Next
            End If
            ' The hash is written last, after all arrays; the box is not written, since ReadBinary
            ' recomputes it.
            writer.WriteInt64(m_hashCode)
        End Sub

        Friend Sub ReadBinary(reader As StreamSectionReader, sectionType As Cube.SectionType)
            ' The flag must be read first, since Stride sizes the vertex and face vertex reads
            ' below.
            m_hasNormals = reader.ReadBoolean()
            m_vertexCount = reader.ReadInt32()
            m_vertices = ReadDoubles(reader, m_vertexCount * Stride)
            m_triangleCount = reader.ReadInt32()
            m_triangles = ReadIntegers(reader, m_triangleCount * 3)
            ' The length read here sizes the face array directly.
            m_faces = ReadIntegers(reader, reader.ReadInt32())
            m_faceVertexCount = reader.ReadInt32()
            ' A negative count is the -1 written for absent face vertices.
            m_faceVertices = If(m_faceVertexCount < 0, Nothing, ReadDoubles(reader, m_faceVertexCount * Stride))
            ' Clamps the -1 marker back to 0, so the field never keeps it.
            m_faceVertexCount = System.Math.Max(m_faceVertexCount, 0)
            m_hashCode = reader.ReadInt64()
            ' The box is not in the stream, so it is rebuilt from the vertices just read.
            m_aabb = ComputeAABB()
        End Sub

        Private Shared Function ReadDoubles(reader As StreamSectionReader, count As Integer) As Double()
            ' A count of 0 gives an empty array and reads nothing.
            Dim result(count - 1) As Double
            For i As Integer = 0 To count - 1
                result(i) = reader.ReadDouble()
            Next
            Return result
        End Function

        Private Shared Function ReadIntegers(reader As StreamSectionReader, count As Integer) As Integer()
            Dim result(count - 1) As Integer
            For i As Integer = 0 To count - 1
                result(i) = reader.ReadInt32()
            Next
            Return result
        End Function
#End Region

    End Class

    ''' <summary>
    ''' A 3D geometry item as the node tree reads it (Geometry3DLeafNode).
    ''' </summary>
    Friend MustInherit Class Geometry3DItem
        Inherits Geometry3DItemBase
    End Class

    ''' <summary>
    ''' What the node tree reads from an item held in compressed or native storage.
    ''' </summary>
    Friend Interface IGeometryStorage
        ''' <summary>
        ''' Members with only ByRef arrays hand back new arrays; members with ByRef counts write
        ''' into the caller's arrays after those counts and advance them.
        ''' </summary>
        Sub GetFaceArrays(ByRef faceVertices As Double(), ByRef faceIndices As Long())
        Sub GetFaceArraysWithNormals(ByRef faceVertices As Double(), ByRef faceIndices As Long())
        Sub GetTriangleArrays(ByRef vertices As Double(), ByRef triangleIndices As Int32())
        Sub AppendTriangleArraysWithNormals(ByRef vertices As Double(), ByRef triangleIndices As Int32())
        Sub AppendFaceArraysWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices As Double(), faceIndices As Int32())
        Sub AppendTriangleAndFaceArraysWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices As Double(), normals As Double(), triangles As Integer(), faceIndices As Integer())
        Function GetUniqueVertexCountWithNormals() As Integer
        Sub GetTriangleAndFaceArraysWithNormals(transformation As Double(), offset As Vector3, ByRef vertices As Single(), ByRef normals As Single(),
                                                ByRef triangleIndices As UInteger(), ByRef faceIndices As Int32())
    End Interface

    ''' <summary>
    ''' What the node tree reads from an item held in array storage.
    ''' </summary>
    Friend Interface IArrayGeometry
        ''' <summary>
        ''' Geometry3DItemBase serves this member and the IGeometryStorage member of the same name
        ''' with a single method.
        ''' </summary>
        Sub AppendTriangleAndFaceArraysWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices As Double(), normals As Double(), triangles As Integer(), faceIndices As Integer())
    End Interface
End Namespace
