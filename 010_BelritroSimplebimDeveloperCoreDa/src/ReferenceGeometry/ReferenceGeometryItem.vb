' Written for part 010 from Actor3D.2's calls: one stored geometry item of a 3D reference geometry
' (the primary or a named geometry of an actor). The first commit declares no such base; its kinds
' (ReferencePnTNGeometry, ...) implement these members.
Namespace ReferenceGeometry
    Friend MustInherit Class ReferenceGeometryItem

        Friend MustOverride ReadOnly Property KeyValue As Integer
        Friend MustOverride ReadOnly Property VerticiesHaveNormals As Boolean

        Friend MustOverride Sub SetGeometry(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer)
        Friend MustOverride Sub SetGeometry(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
        Friend MustOverride Sub SetGeometry(vertices() As Double, triangles() As Integer, faces() As Integer, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
        Friend MustOverride Sub SetGeometry(vertices() As Double, triangles() As Integer, faces() As Integer, faceVertices() As Double, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVerticesCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
        Friend MustOverride Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer)
        Friend MustOverride Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
        Friend MustOverride Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, faces() As Integer, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)
        Friend MustOverride Sub SetGeometryWithNormals(vertices() As Double, triangles() As Integer, faces() As Integer, faceVertices() As Double, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVerticesCount As Integer, aabb As AxisAlignedBoundingBox, hashcode As Long)

        Friend MustOverride Sub AddTriangleList(triangles As IEnumerable(Of Triangle3D), count As Integer)
        Friend MustOverride Sub AddTriangleWithNormalsList(triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer)
        Friend MustOverride Function GetTriangles() As Triangle3DCollection
        Friend MustOverride Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
    End Class
End Namespace
