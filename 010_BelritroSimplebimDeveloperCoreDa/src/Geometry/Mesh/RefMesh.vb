' Holds the shared state of a reference mesh: its bounding box, content signature, reference count
' and the triangle and vertex counts behind the compression and optimize figures. The fill methods
' either scan triangle objects or index-plus-vertex arrays to derive the bounding box, triangle
' count and signature, or take a precomputed box and signature from the caller, and then pass the
' data to the FillBinaryArray routines. Derived classes report vertex statistics through protected
' setters, and the ratio properties are computed from those counts. The serialization helpers
' write and read a count at a width picked by a switch flag, so a reader must use the same flag
' the writer used.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Geometry.Mesh

    Partial Friend MustInherit Class RefMesh
        Implements IRefMesh

#Region "Constructors"

        ''' <summary>
        ''' Protected, so only derived classes create instances; the reference count starts at zero
        ''' and the signature at -1 until a fill method runs.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

#Region "Public Interface Members"

        ''' <summary>
        ''' Changed only by AddReference and RemoveReference, one step at a time, and exposed
        ''' read-only through ReferenceCount.
        ''' </summary>
        Private _referenceCount As Int32
        ''' <summary>
        ''' Set either by a CalculateAABB overload from scanned vertex positions or copied as given
        ''' by the fill overloads that take a precomputed box.
        ''' </summary>
        Private _aabb As AxisAlignedBoundingBox

        Friend Property Id As Int32 Implements IRefMesh.Id

        Friend ReadOnly Property ReferenceCount As Int32 Implements IRefMesh.ReferenceCount
            Get
                Return _referenceCount
            End Get
        End Property

        Friend Sub AddReference() Implements IRefMesh.AddReference
            _referenceCount += 1
        End Sub

        Friend Sub RemoveReference() Implements IRefMesh.RemoveReference
            _referenceCount -= 1
        End Sub

        Friend Function GetAABB() As AxisAlignedBoundingBox Implements IRefMesh.GetAABB
            Return _aabb
        End Function

        ''' <summary>
        ''' Lays out the minimum corner first and then the maximum corner, for example a box from
        ''' (0,-1,2) to (3,4,5) gives {0,-1,2,3,4,5}.
        ''' </summary>
        Friend Function AABBToArray() As Double() Implements IRefMesh.AABBToArray
            Return {_aabb.XMin, _aabb.YMin, _aabb.ZMin, _aabb.XMax, _aabb.YMax, _aabb.ZMax}
        End Function

#Region "Fill triangles"

        ''' <summary>
        ''' Seeds all six extremes from the first triangle's Vertex1 and then widens them with every
        ''' other vertex. With an empty sequence the loop never runs, so the box is built from six
        ''' zeros and the triangle count becomes 0. It ends by overwriting the triangle count with
        ''' the number of triangles it enumerated.
        ''' </summary>
        Protected Sub CalculateAABB(ByVal triangles As IEnumerable(Of Triangle3D))
            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double
            Dim first As Boolean = True

            Dim count As Int32 = 0
            ' The count comes from the enumeration itself, not from the count argument that
            ' FillTriangles receives.
            For Each triangle As Triangle3D In triangles
                count += 1
                If first Then
                    xmin = triangle.Vertex1.X
                    ymin = triangle.Vertex1.Y
                    zmin = triangle.Vertex1.Z
                    xmax = triangle.Vertex1.X
                    ymax = triangle.Vertex1.Y
                    zmax = triangle.Vertex1.Z
                    first = False
                Else
                    ' The first triangle's Vertex1 already seeded the extremes, so only later
                    ' triangles send Vertex1 through the comparison.
                    CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                         triangle.Vertex1.X, triangle.Vertex1.Y, triangle.Vertex1.Z)
                End If
                CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                     triangle.Vertex2.X, triangle.Vertex2.Y, triangle.Vertex2.Z)
                CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                     triangle.Vertex3.X, triangle.Vertex3.Y, triangle.Vertex3.Z)
            Next

            _aabb = New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
            CalculateTriangleCount(count)
        End Sub

        ''' <summary>
        ''' Works the same way as the Triangle3D overload; only vertex positions feed the box, and
        ''' the normals carried by each triangle play no part.
        ''' </summary>
        Private Sub CalculateAABB(ByVal triangles As IEnumerable(Of Triangle3DWithNormals))
            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double
            Dim first As Boolean = True

            Dim count As Int32 = 0
            For Each triangle As Triangle3DWithNormals In triangles
                count += 1
                If first Then
                    xmin = triangle.Vertex1.X
                    ymin = triangle.Vertex1.Y
                    zmin = triangle.Vertex1.Z
                    xmax = triangle.Vertex1.X
                    ymax = triangle.Vertex1.Y
                    zmax = triangle.Vertex1.Z
                    first = False
                Else
                    CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                         triangle.Vertex1.X, triangle.Vertex1.Y, triangle.Vertex1.Z)
                End If
                CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                     triangle.Vertex2.X, triangle.Vertex2.Y, triangle.Vertex2.Z)
                CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                     triangle.Vertex3.X, triangle.Vertex3.Y, triangle.Vertex3.Z)
            Next

            _aabb = New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
            CalculateTriangleCount(count)
        End Sub

        ''' <summary>
        ''' triangles holds three vertex indices per triangle, and vertex i occupies vertices(i*3)
        ''' to vertices(i*3+2). Only the first triangleCollectionSize*3 index entries are read, so
        ''' either array may be longer than the data in use.
        ''' </summary>
        Private Sub CalculateAABB(ByVal vertices As Double(),
                                  ByVal triangles As Int32(),
                                  ByVal triangleCollectionSize As Int32)

            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double

            Dim indexOfVertex As Int32

            Dim first As Boolean = True
            For collectionIndex As Int32 = 0 To triangleCollectionSize - 1
                For vertexIndex As Int32 = 0 To 2
                    ' Example: for collectionIndex 1 with triangles(3..5) = {4,0,2}, the first
                    ' corner maps to vertex 4, whose coordinates sit at vertices(12), (13) and
                    ' (14).
                    indexOfVertex = triangles(collectionIndex * 3 + vertexIndex) * 3

                    ' Unlike the object overloads, the first-flag check runs for every corner; a
                    ' vertex shared by several triangles is simply compared again, which leaves
                    ' the extremes unchanged.
                    If first Then
                        xmin = vertices(indexOfVertex + 0)
                        ymin = vertices(indexOfVertex + 1)
                        zmin = vertices(indexOfVertex + 2)
                        xmax = vertices(indexOfVertex + 0)
                        ymax = vertices(indexOfVertex + 1)
                        zmax = vertices(indexOfVertex + 2)
                        first = False
                    Else
                        CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                             vertices(indexOfVertex + 0), vertices(indexOfVertex + 1), vertices(indexOfVertex + 2))
                    End If
                Next
            Next

            _aabb = New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
            ' The triangle count is taken from the argument, not from the length of the triangles
            ' array.
            CalculateTriangleCount(triangleCollectionSize)
        End Sub

        ''' <summary>
        ''' Same scan as the plain array overload but with a stride of six, and only the first three
        ''' values of each record, the position, affect the box.
        ''' </summary>
        Private Sub CalculateAABBWithNormals(ByVal vertices As Double(),
                                             ByVal triangles As Int32(),
                                             ByVal triangleCollectionSize As Int32)

            Dim xmin As Double
            Dim ymin As Double
            Dim zmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim zmax As Double

            Dim indexOfVertex As Int32

            Dim first As Boolean = True
            For collectionIndex As Int32 = 0 To triangleCollectionSize - 1
                For vertexIndex As Int32 = 0 To 2
                    ' Each vertex is stored with its normal, six values per vertex
                    indexOfVertex = triangles(collectionIndex * 3 + vertexIndex) * 6

                    ' Example: vertex index 4 starts at vertices(24), so its position is read from
                    ' 24, 25 and 26.
                    If first Then
                        xmin = vertices(indexOfVertex + 0)
                        ymin = vertices(indexOfVertex + 1)
                        zmin = vertices(indexOfVertex + 2)
                        xmax = vertices(indexOfVertex + 0)
                        ymax = vertices(indexOfVertex + 1)
                        zmax = vertices(indexOfVertex + 2)
                        first = False
                    Else
                        CalculateNewExtremes(xmin, ymin, zmin, xmax, ymax, zmax,
                                             vertices(indexOfVertex + 0), vertices(indexOfVertex + 1), vertices(indexOfVertex + 2))
                    End If
                Next
            Next

            _aabb = New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)
            CalculateTriangleCount(triangleCollectionSize)
        End Sub

        ''' <summary>
        ''' The extremes are passed ByRef and updated in place. Strict comparisons mean an equal
        ''' coordinate leaves a bound as it is, and a NaN coordinate compares false both ways, so it
        ''' never replaces an existing bound.
        ''' </summary>
        Private Sub CalculateNewExtremes(ByRef xmin As Double, ByRef ymin As Double, ByRef zmin As Double, ByRef xmax As Double, ByRef ymax As Double, ByRef zmax As Double, ByVal x As Double, ByVal y As Double, ByVal z As Double)
            If xmin > x Then xmin = x
            If ymin > y Then ymin = y
            If zmin > z Then zmin = z

            If xmax < x Then xmax = x
            If ymax < y Then ymax = y
            If zmax < z Then zmax = z
        End Sub

        ''' <summary>
        ''' The triangles sequence is enumerated three times, by the box scan, by the signature and
        ''' by the binary fill, so it must yield the same triangles on each pass. The box scan also
        ''' sets the triangle count before the binary fill runs.
        ''' </summary>
        Friend Sub FillTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Int32) Implements IRefMesh.FillTrianglesFromList
            CalculateAABB(triangles)
            _contentSignature = CalculateSignature(triangles)
            FillBinaryArray(triangles, count)
        End Sub

        Friend Sub FillTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal count As Int32) Implements IRefMesh.FillTrianglesWithNormals
            CalculateAABB(triangles)
            _contentSignature = CalculateSignature(triangles)
            FillBinaryArrayWithNormals(triangles, count)
        End Sub

        ''' <summary>
        ''' Rebuilds the box, triangle count and signature from the mesh's own stored triangles,
        ''' choosing the normals path from HasNormals. The signature then comes from the
        ''' per-triangle hash sum, not from the coordinate-hash formula used by the array overloads.
        ''' </summary>
        Friend Sub RecalculateAABBAndSignature()
            Dim triangles As Triangle3DCollection
            Dim trianglesWithNormals As Triangle3DWithNormalsCollection

            If Me.HasNormals Then
                trianglesWithNormals = Me.GetTrianglesWithNormals()
                CalculateAABB(trianglesWithNormals)
                _contentSignature = CalculateSignature(trianglesWithNormals)
            Else
                triangles = Me.GetTriangles()
                CalculateAABB(triangles)
                _contentSignature = CalculateSignature(triangles)
            End If
        End Sub

        ''' <summary>
        ''' vertexCount goes only to the binary fill; the box and signature scans are bounded by
        ''' triangleCollectionSize and the indices themselves.
        ''' </summary>
        Friend Sub FillTriangles(ByVal vertices As Double(),
                                 ByVal triangles As Int32(),
                                 ByVal vertexCount As Int32,
                                 ByVal triangleCollectionSize As Int32) Implements IRefMesh.FillTriangles
            CalculateAABB(vertices, triangles, triangleCollectionSize)
            _contentSignature = CalculateSignature(vertices, triangles, triangleCollectionSize)
            FillBinaryArray(vertices, triangles, vertexCount, triangleCollectionSize)
        End Sub

        ''' <summary>
        ''' The box and signature here read six-value vertex records, so the vertices array must use
        ''' the position-plus-normal layout.
        ''' </summary>
        Friend Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(),
                                                  ByVal triangles As Int32(),
                                                  ByVal vertexCount As Int32,
                                                  ByVal triangleCollectionSize As Int32) Implements IRefMesh.FillTrianglesWithVertexNormals
            CalculateAABBWithNormals(vertices, triangles, triangleCollectionSize)
            _contentSignature = CalculateSignatureWithNormals(vertices, triangles, triangleCollectionSize)
            FillBinaryArrayWithNormals(vertices, triangles, vertexCount, triangleCollectionSize)
        End Sub

        ''' <summary>
        ''' Stores the given box and signature as they are, without scanning the vertices, so they
        ''' must describe the data passed in. These lines do not touch the triangle count.
        ''' </summary>
        Friend Sub FillTriangles(ByVal vertices As Double(),
                                 ByVal triangles As Int32(),
                                 ByVal vertexCount As Int32,
                                 ByVal triangleCollectionSize As Int32,
                                 ByVal aabb As AxisAlignedBoundingBox,
                                 ByVal contentSignature As Int64) Implements IRefMesh.FillTriangles
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArray(vertices, triangles, vertexCount, triangleCollectionSize)
        End Sub

        ''' <summary>
        ''' Same as the precomputed plain overload, but the arrays must use the six-value layout
        ''' expected by FillBinaryArrayWithNormals.
        ''' </summary>
        Friend Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(),
                                                  ByVal triangles As Int32(),
                                                  ByVal vertexCount As Int32,
                                                  ByVal triangleCollectionSize As Int32,
                                                  ByVal aabb As AxisAlignedBoundingBox,
                                                  ByVal contentSignature As Int64) Implements IRefMesh.FillTrianglesWithVertexNormals
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArrayWithNormals(vertices, triangles, vertexCount, triangleCollectionSize)
        End Sub

        ''' <summary>
        ''' The faces array and faceCount are not examined here and go straight to the binary fill
        ''' along with the precomputed box and signature.
        ''' </summary>
        Friend Sub FillTriangles(ByVal vertices As Double(),
                                 ByVal triangles As Int32(),
                                 ByVal faces As Int32(),
                                 ByVal vertexCount As Int32,
                                 ByVal triangleCollectionSize As Int32,
                                 ByVal faceCount As Int32,
                                 ByVal aabb As AxisAlignedBoundingBox,
                                 ByVal contentSignature As Int64) Implements IRefMesh.FillTriangles
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArray(vertices, triangles, faces, vertexCount, triangleCollectionSize, faceCount)
        End Sub

        Friend Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(),
                                                  ByVal triangles As Int32(),
                                                  ByVal faces As Int32(),
                                                  ByVal vertexCount As Int32,
                                                  ByVal triangleCollectionSize As Int32,
                                                  ByVal faceCount As Int32,
                                                  ByVal aabb As AxisAlignedBoundingBox,
                                                  ByVal contentSignature As Int64) Implements IRefMesh.FillTrianglesWithVertexNormals
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArrayWithNormals(vertices, triangles, faces, vertexCount, triangleCollectionSize, faceCount)
        End Sub

        ''' <summary>
        ''' Normals arrive in their own array with their own count, rather than interleaved in
        ''' vertices, and are forwarded unchanged.
        ''' </summary>
        Public Sub FillTriangles(ByVal vertices As Double(),
                                 ByVal triangles As Int32(),
                                 ByVal faces As Int32(),
                                 ByVal normals As Double(),
                                 ByVal vertexCount As Int32,
                                 ByVal triangleCollectionSize As Int32,
                                 ByVal faceCount As Int32,
                                 ByVal normalCount As Int32,
                                 ByVal aabb As AxisAlignedBoundingBox,
                                 ByVal contentSignature As Int64) Implements IRefMesh.FillTriangles
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArray(vertices, triangles, faces, normals, vertexCount, triangleCollectionSize, faceCount, normalCount)
        End Sub

        ''' <summary>
        ''' Forwards separate normals and faces to the normals-aware binary fill; no scan of the
        ''' data happens here.
        ''' </summary>
        Public Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(),
                                                  ByVal triangles As Int32(),
                                                  ByVal faces As Int32(),
                                                  ByVal normals As Double(),
                                                  ByVal vertexCount As Int32,
                                                  ByVal triangleCollectionSize As Int32,
                                                  ByVal faceCount As Int32,
                                                  ByVal normalCount As Int32,
                                                  ByVal aabb As AxisAlignedBoundingBox,
                                                  ByVal contentSignature As Int64) Implements IRefMesh.FillTrianglesWithVertexNormals
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArrayWithNormals(vertices, triangles, faces, normals, vertexCount, triangleCollectionSize, faceCount, normalCount)
        End Sub

        ''' <summary>
        ''' Adds an index array into normals, with its own count, so normals can be shared
        ''' independently of vertex positions; everything is forwarded unchanged.
        ''' </summary>
        Public Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(),
                                                  ByVal triangles As Int32(),
                                                  ByVal faces As Int32(),
                                                  ByVal normalIndices As Int32(),
                                                  ByVal normals As Double(),
                                                  ByVal vertexCount As Int32,
                                                  ByVal triangleCollectionSize As Int32,
                                                  ByVal faceCount As Int32,
                                                  ByVal normalIndexCount As Int32,
                                                  ByVal normalCount As Int32,
                                                  ByVal aabb As AxisAlignedBoundingBox,
                                                  ByVal contentSignature As Int64) Implements IRefMesh.FillTrianglesWithVertexNormals
            _aabb = aabb
            _contentSignature = contentSignature
            FillBinaryArrayWithNormals(vertices, triangles, faces, normalIndices, normals, vertexCount, triangleCollectionSize, faceCount, normalIndexCount, normalCount)
        End Sub

        ''' <summary>
        ''' Delegates to FillTriangles, so the box, triangle count and signature are recomputed from
        ''' this batch alone rather than merged with earlier data.
        ''' </summary>
        Friend Sub AddTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Int32)
            FillTriangles(triangles, count)
        End Sub

        Friend Sub AddTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal count As Int32)
            FillTrianglesWithNormals(triangles, count)
        End Sub

#End Region

#End Region

#Region "Compression"

        ''' <summary>
        ''' Apart from _triangleCount, which the box scans also set, these counts change only
        ''' through the protected setters below, so derived classes must keep them current for the
        ''' ratio properties to mean anything.
        ''' </summary>
        Private _triangleCount As Int32
        Private _vertexIndexCount As Int32
        Private _flushedCount As Int32
        Private _unNecessaryVertexCount As Int32
        Private _flushedVertexCount As Int32

        Public ReadOnly Property TriangleCount As Int32 Implements IRefMesh.TriangleCount
            Get
                Return _triangleCount
            End Get
        End Property

        Public ReadOnly Property VertexIndexCount As Int32 Implements IRefMesh.VertexIndexCount
            Get
                Return _vertexIndexCount
            End Get
        End Property

        Public ReadOnly Property FlushedCount As Int32 Implements IRefMesh.FlushedCount
            Get
                Return _flushedCount
            End Get
        End Property

        Public ReadOnly Property UnNecessaryVertexCount As Int32 Implements IRefMesh.UnNecessaryVertexCount
            Get
                Return _unNecessaryVertexCount
            End Get
        End Property

        Public ReadOnly Property FlushedVertexCount As Int32 Implements IRefMesh.FlushedVertexCount
            Get
                Return _flushedVertexCount
            End Get
        End Property

#Region "Calculate triangle count"

        ''' <summary>
        ''' Overwrites rather than adds; each scanning CalculateAABB overload calls it as its last
        ''' step.
        ''' </summary>
        Protected Sub CalculateTriangleCount(ByVal triangleCount As Int32)
            _triangleCount = triangleCount
        End Sub

        ''' <summary>
        ''' Grows the count by exactly one per call, for derived classes that add triangles one at a
        ''' time.
        ''' </summary>
        Protected Sub AddToTriangleCount()
            _triangleCount += 1
        End Sub

#End Region

        Protected Sub SetVertexIndexCount(ByVal count As Int32)
            _vertexIndexCount = count
        End Sub

        Protected Sub SetFlushedCount(ByVal count As Int32)
            _flushedCount = count
        End Sub

        Protected Sub SetUnNecessaryVertexCount(ByVal count As Int32)
            _unNecessaryVertexCount = count
        End Sub

        Protected Sub SetFlushedVertexCount(ByVal count As Int32)
            _flushedVertexCount = count
        End Sub

        Public ReadOnly Property IsSuitableForCompression As Boolean Implements IRefMesh.IsSuitableForCompression
            Get
                ' Each triangle has three corners. Example: 10 triangles give 30 corners, so a
                ' VertexIndexCount of 18 makes this True, while 30 or more makes it False.
                Return (TriangleCount * 3) > VertexIndexCount
            End Get
        End Property

        Public ReadOnly Property CompressionRate As Double Implements IRefMesh.CompressionRate
            Get
                ' Uses the same corner total. Example: 100 triangles and 120 vertex indices give 1
                ' - 120/300 = 0.6.
                Return 1 - (CType(VertexIndexCount, Double) / CType(TriangleCount * 3, Double))
            End Get
        End Property

        ''' <summary>
        ''' Reports True only for meshes with normals whose UnNecessaryVertexCount is below three
        ''' per triangle; meshes without normals always report False.
        ''' </summary>
        Public ReadOnly Property IsSuitableForOptimize As Boolean Implements IRefMesh.IsSuitableForOptimize
            Get
                If Me.HasNormals Then
                    Return (TriangleCount * 3) > Me.UnNecessaryVertexCount
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property Optimizeability As Double Implements IRefMesh.Optimizeability
            Get
                If Me.HasNormals Then
                    ' Example: 50 triangles with 30 unnecessary vertices give 1 - 30/150 = 0.8; a
                    ' mesh without normals returns 0.
                    Return 1 - (CType(Me.UnNecessaryVertexCount, Double) / CType(TriangleCount * 3, Double))
                Else
                    Return 0
                End If
            End Get
        End Property

#End Region

#Region "Signature"

        ''' <summary>
        ''' GetSignature returns -1 until a fill method or RecalculateAABBAndSignature stores a
        ''' computed value.
        ''' </summary>
        Private _contentSignature As Int64 = -1L

        ''' <summary>
        ''' Adds up the triangles' hash codes, widened to Int64, so the result does not depend on
        ''' triangle order and an empty sequence gives 0.
        ''' </summary>
        Private Function CalculateSignature(ByVal triangles As IEnumerable(Of Triangle3D)) As Int64
            Dim signature As Int64 = 0L
            Dim first As Boolean = True
            For Each triangle As Triangle3D In triangles
                If first Then
                    signature = triangle.GetHashCode
                    first = False
                Else
                    signature += triangle.GetHashCode
                End If
            Next
            Return signature
        End Function

        ''' <summary>
        ''' Same summing rule as the Triangle3D overload, applied to triangles that carry normals.
        ''' </summary>
        Private Function CalculateSignature(ByVal triangles As IEnumerable(Of Triangle3DWithNormals)) As Int64
            Dim signature As Int64 = 0L
            Dim first As Boolean = True
            For Each triangle As Triangle3DWithNormals In triangles
                If first Then
                    signature = triangle.GetHashCode
                    first = False
                Else
                    signature += triangle.GetHashCode
                End If
            Next
            Return signature
        End Function

        ''' <summary>
        ''' Walks every corner in index order and folds the hash codes of its three coordinates into
        ''' a running Int64 using addition and Xor. A vertex shared by several triangles contributes
        ''' once per reference, and an empty collection gives 0.
        ''' </summary>
        Private Function CalculateSignature(ByVal vertices As Double(),
                                            ByVal triangles As Int32(),
                                            ByVal triangleCollectionSize As Int32) As Int64

            Dim collectionIndex As Int32
            Dim vertexIndex As Int32
            Dim indexOfVertex As Int32

            Dim first As Boolean = True
            Dim signature As Int64 = 0L
            For collectionIndex = 0 To triangleCollectionSize - 1
                For vertexIndex = 0 To 2
                    indexOfVertex = triangles(collectionIndex * 3 + vertexIndex) * 3

                    If first Then
                        signature = (vertices(indexOfVertex + 0).GetHashCode Xor vertices(indexOfVertex + 1).GetHashCode Xor vertices(indexOfVertex + 2).GetHashCode)
                        first = False
                    Else
                        signature = signature + vertices(indexOfVertex + 0).GetHashCode Xor vertices(indexOfVertex + 1).GetHashCode Xor vertices(indexOfVertex + 2).GetHashCode
                    End If
                Next
            Next

            Return signature
        End Function

        ''' <summary>
        ''' Uses the same folding as the plain array overload with a stride of six, and reads only
        ''' positions, so changing the normals alone does not change the signature.
        ''' </summary>
        Private Function CalculateSignatureWithNormals(ByVal vertices As Double(),
                                                       ByVal triangles As Int32(),
                                                       ByVal triangleCollectionSize As Int32) As Int64

            Dim collectionIndex As Int32
            Dim vertexIndex As Int32
            Dim indexOfVertex As Int32

            Dim first As Boolean = True
            Dim signature As Int64 = 0L
            For collectionIndex = 0 To triangleCollectionSize - 1
                For vertexIndex = 0 To 2
                    ' Each vertex is stored with its normal, six values per vertex
                    indexOfVertex = triangles(collectionIndex * 3 + vertexIndex) * 6

                    If first Then
                        signature = (vertices(indexOfVertex + 0).GetHashCode Xor vertices(indexOfVertex + 1).GetHashCode Xor vertices(indexOfVertex + 2).GetHashCode)
                        first = False
                    Else
                        signature = signature + vertices(indexOfVertex + 0).GetHashCode Xor vertices(indexOfVertex + 1).GetHashCode Xor vertices(indexOfVertex + 2).GetHashCode
                    End If
                Next
            Next

            Return signature
        End Function

        ''' <summary>
        ''' Returns the stored value without recomputing it; after the precomputed fill overloads
        ''' this is exactly the caller's value.
        ''' </summary>
        Public Function GetSignature() As Int64
            Return _contentSignature
        End Function

#End Region

#Region "Optimize"

        ''' <summary>
        ''' The base implementation changes nothing and returns 0; derived classes override it to do
        ''' their own optimization.
        ''' </summary>
        Friend Overridable Function Optimize() As Int64 Implements IRefMesh.Optimize
            Return 0L
        End Function

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Returns SwitchToInt32 whatever the count and flag are, so a count written with this
        ''' choice takes four bytes.
        ''' </summary>
        Protected Function GetInt32OrInt16(ByVal count As Int32, ByVal flag As DataCubeSerializationHelper.Int32OrInt16Switch) As DataCubeSerializationHelper.Int32OrInt16Switch
            Return DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32
        End Function

        ''' <summary>
        ''' Like GetInt32OrInt16, it returns SwitchToInt32 for any input.
        ''' </summary>
        Protected Function GetInt32OrInt8(ByVal count As Int32, ByVal flag As DataCubeSerializationHelper.Int32OrInt16Switch) As DataCubeSerializationHelper.Int32OrInt16Switch
            Return DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32
        End Function

        ''' <summary>
        ''' Convert.ToByte and Convert.ToInt16 throw OverflowException when count falls outside 0 to
        ''' 255 or -32768 to 32767, so the flag must suit the value. A flag matching none of the
        ''' cases writes nothing.
        ''' </summary>
        Protected Sub WriteInt32OrInt16(ByVal binaryWriter As ContiguousMemoryStream, ByVal flag As DataCubeSerializationHelper.Int32OrInt16Switch, ByVal count As Int32)
            Select Case flag
                Case DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt8
                    binaryWriter.WriteByte(Convert.ToByte(count))
                Case DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt16
                    binaryWriter.WriteInt16(Convert.ToInt16(count))
                Case DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32
                    binaryWriter.WriteInt32(count)
            End Select
        End Sub

        ''' <summary>
        ''' Must be called with the same flag used by WriteInt32OrInt16 for this value, or the
        ''' stream goes out of step. An unmatched flag reads nothing and returns 0.
        ''' </summary>
        Protected Function ReadInt32OrInt16(ByVal binaryReader As ContiguousMemoryStream, ByVal flag As DataCubeSerializationHelper.Int32OrInt16Switch) As Int32
            Dim output As Int32

            Select Case flag
                Case DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt8
                    ' A byte widens to 0 through 255, while ReadInt16 keeps its sign when widened
                    ' to Int32.
                    output = binaryReader.ReadByte
                Case DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt16
                    output = binaryReader.ReadInt16
                Case DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32
                    output = binaryReader.ReadInt32
            End Select

            Return output
        End Function

#End Region

    End Class

End Namespace
