' Written for part 010 from its one reader, Geometry3DItemInfo.New(item): the statistics a stored 3D
' geometry item hands out. Nothing in the first commit declares it.
Namespace ReferenceGeometry
    Friend Interface ISerializable3DItem
        ReadOnly Property HasNormals As Boolean
        ReadOnly Property TriangleCount As Integer
        ReadOnly Property VertexCount As Integer
        ReadOnly Property FaceVertexCount As Integer
        ReadOnly Property FaceNormalCount As Integer
        ReadOnly Property FaceIndiciesCount As Integer
    End Interface
End Namespace
