' The interface of the vertex-and-face groups (AbstractVerticiesAndFacesGroup implements it): written from its Implements clauses, in the namespace they name.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Global.xqshiRjXjwlEZgGUfb7

    Friend Interface x7uWOTj45t7FXgsIF48

        Sub xxePZ8uNRb()
        Sub MiKPg3RZOT()
        Function TrbPCr1r2C() As AxisAlignedBoundingBox
        Function MLkPME3EXq() As Double()
        Sub T3rPvSmsGy(triangles As IEnumerable(Of Triangle3D), parentId As Integer)
        Sub N0KPEU1iuf(triangles As IEnumerable(Of Triangle3DWithNormals), parentId As Integer)
        Sub V3aPJcoyng(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer)
        Sub HEbPGJFygK(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer)
        Sub V3aPJcoyng(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long)
        Sub HEbPGJFygK(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long)
        Sub V3aPJcoyng(vertices As Double(), ignoredVertexArray As Integer(), indices As Integer(), numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long)
        Sub HEbPGJFygK(vertices As Double(), ignoredVertexArray As Integer(), indices As Integer(), numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long)
        Sub V3aPJcoyng(vertices As Double(), normalizedVertices As Integer(), indices As Integer(), normals As Double(), numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer, numberOfUVElements As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long)
        Sub HEbPGJFygK(vertices As Double(), normalizedVertices As Integer(), indices As Integer(), normals As Double(), numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer, numberOfUVElements As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long)
        ReadOnly Property TriangleCount As Integer
        ReadOnly Property VertexCount As Integer
        ReadOnly Property FaceVertexCount As Integer
        ReadOnly Property NormalCount As Integer
        ReadOnly Property FaceIndiciesCount As Integer
        ReadOnly Property IsVerticesCompressed As Boolean
        ReadOnly Property VerticesCompressionRatio As Double
        ReadOnly Property IsNormalsCompressed As Boolean
        ReadOnly Property NormalsCompressionRatio As Double
        Function Optimize() As Long

    End Interface

End Namespace
