' Written for part 010 from its callers (Geometry3DNodeCollection.GeometryCreator, ReferenceGeometryCollection's
' item conversion): a store that takes a mesh's triangles. Nothing in the first commit declares it.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Geometry
    Friend Interface ITriangleStorage
        Sub AddTriangles(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexNormals As Double(),
                         vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer, normalCount As Integer,
                         aabb As AxisAlignedBoundingBox, aabbHash As Long)
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexNormals As Double(),
                         vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer, normalCount As Integer,
                         aabb As AxisAlignedBoundingBox, aabbHash As Long)
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), polyFaceIndices As Integer(),
                         vertexNormals As Double(), vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer,
                         polyFaceCount As Integer, normalCount As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long)
        Sub SetTriangles(triangles As IEnumerable(Of Triangle3D), count As Integer)
        Sub SetTriangles(triangles As IEnumerable(Of Triangle3DWithNormals), count As Integer)
        Sub Complete()
    End Interface
End Namespace
