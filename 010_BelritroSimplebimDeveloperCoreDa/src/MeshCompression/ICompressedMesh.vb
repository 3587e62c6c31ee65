' Declares the contract for a mesh that is filled either from triangle sequences, with or without
' normals, together with a compression level, or directly from flat vertex and index arrays. Once
' filled, it reports its triangle, vertex, normal and face counts, whether vertices and normals
' were compressed and at what ratio, its bounding box and its quantization values.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.MeshCompression
    Friend Interface ICompressedMesh

        ReadOnly Property TriangleCount As Integer
        ReadOnly Property VertexCount As Integer
        ReadOnly Property NormalCount As Integer
        ReadOnly Property FaceCount As Integer
        ReadOnly Property IsVerticesCompressed As Boolean
        ReadOnly Property VerticesCompressionRatio As Double
        ReadOnly Property IsNormalsCompressed As Boolean
        ReadOnly Property NormalsCompressionRatio As Double

        ''' <summary>
        ''' Both triangle-adding members take an integer compression level alongside the sequence.
        ''' </summary>
        Sub AddTriangles( _
            triangles As System.Collections.Generic.IEnumerable(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D) _
            , compressionLevel As Integer)

        Sub AddTrianglesWithNormals( _
            triangles As System.Collections.Generic.IEnumerable(Of Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals) _
            , compressionLevel As Integer)

        ''' <summary>
        ''' The three overloads differ in what they take: arrays only; arrays with a bounding box
        ''' and id; or additionally normal indices and a normal count. Each takes explicit counts
        ''' beside the arrays.
        ''' </summary>
        Sub SetVertices(vertices As Single(), indices As Integer(), vertexCount As Integer, indexCount As Integer)
        Sub SetVertices( _
            vertices As Single(), indices As Integer(), normalIndices As Integer(), vertexCount As Integer, indexCount As Integer, normalCount As Integer, _
            bounds As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, _
            id As Long)
        Sub SetVertices(vertices As Single(), indices As Integer(), vertexCount As Integer, indexCount As Integer, bounds As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, id As Long)

        Function GetBounds() As Global.Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox

        Function GetQuantizationValues() As Double()

    End Interface
End Namespace
