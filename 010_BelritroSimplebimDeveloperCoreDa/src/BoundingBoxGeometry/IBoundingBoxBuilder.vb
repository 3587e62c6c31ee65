' The interface of the bounding box builders, which BoundingBoxBuilderBase implements: written from its Implements clauses, in the namespace they name.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Global.ksX8ZbWTPJAy92uJFnN

    Friend Interface IBoundingBoxBuilder

        Function LNZFdITqKs() As Integer
        Sub nePFflgOSO(ByVal value As Integer)
        Function C7ZFwdK6DR() As Integer
        Sub X6fFAxK90G()
        Sub mdbF1Omc8a()
        Function TRcF60gtCQ() As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox
        Function EFDFbevy8r() As Double()
        Sub IxUFvxUxE3(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), ByVal triangleCount As Integer)
        Sub n7yFBbEyyp(ByVal trianglesWithNormals As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), ByVal deduplicatedTriangleCount As Integer)
        Sub Pg5FSdKE5J(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer)
        Sub QFpFlE19oM(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer)
        Sub Pg5FSdKE5J(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBoxIn As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        Sub QFpFlE19oM(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBoxIn As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        Sub Pg5FSdKE5J(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        Sub QFpFlE19oM(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        Function Optimize() As Long

    End Interface

End Namespace
