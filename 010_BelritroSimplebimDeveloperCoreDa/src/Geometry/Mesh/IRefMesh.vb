' The interface of the reference meshes, which RefMesh implements: written from its Implements clauses.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Geometry.Mesh

    Friend Interface IRefMesh

        Property Id As Int32
        ReadOnly Property ReferenceCount As Int32
        Sub AddReference()
        Sub RemoveReference()
        Function GetAABB() As AxisAlignedBoundingBox
        Function AABBToArray() As Double()
        Sub FillTrianglesFromList(ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Int32)
        Sub FillTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal count As Int32)
        Sub FillTriangles(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32)
        Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32)
        Sub FillTriangles(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        Sub FillTriangles(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal faces As Int32(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal faceCount As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal faces As Int32(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal faceCount As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        Sub FillTriangles(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal faces As Int32(), ByVal normals As Double(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal faceCount As Int32, ByVal normalCount As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal faces As Int32(), ByVal normals As Double(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal faceCount As Int32, ByVal normalCount As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        Sub FillTrianglesWithVertexNormals(ByVal vertices As Double(), ByVal triangles As Int32(), ByVal faces As Int32(), ByVal normalIndices As Int32(), ByVal normals As Double(), ByVal vertexCount As Int32, ByVal triangleCollectionSize As Int32, ByVal faceCount As Int32, ByVal normalIndexCount As Int32, ByVal normalCount As Int32, ByVal aabb As AxisAlignedBoundingBox, ByVal contentSignature As Int64)
        ReadOnly Property TriangleCount As Int32
        ReadOnly Property VertexIndexCount As Int32
        ReadOnly Property FlushedCount As Int32
        ReadOnly Property UnNecessaryVertexCount As Int32
        ReadOnly Property FlushedVertexCount As Int32
        ReadOnly Property IsSuitableForCompression As Boolean
        ReadOnly Property CompressionRate As Double
        ReadOnly Property IsSuitableForOptimize As Boolean
        ReadOnly Property Optimizeability As Double
        Function Optimize() As Int64

    End Interface

End Namespace
