' The interface of the bounding box builders, which BoundingBoxBuilderBase implements: written from its Implements clauses, in the namespace they name.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Global.BoundingBoxGeometry

    ''' <summary>
    ''' Declared Friend, so only code in the same assembly can name this interface.
    ''' </summary>
    Friend Interface IBoundingBoxBuilder

        ''' <summary>
        ''' The phase is read through GetPhase and written through SetPhase as a plain Integer, and
        ''' the interface sets no range on it.
        ''' </summary>
        Function GetPhase() As Integer
        Sub SetPhase(ByVal value As Integer)
        ''' <summary>
        ''' GetRefCount goes with Retain and Release. The interface holds no state itself, so any
        ''' counting is kept by the implementing class.
        ''' </summary>
        Function GetRefCount() As Integer
        Sub Retain()
        Sub Release()
        ''' <summary>
        ''' The bounds come in two forms: as an AxisAlignedBoundingBox here, and as a Double array
        ''' from GetBoundsArray.
        ''' </summary>
        Function GetBounds() As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox
        Function GetBoundsArray() As Double()
        ''' <summary>
        ''' The triangle count is passed as its own argument beside the enumerable.
        ''' </summary>
        Sub BuildFromTriangles(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), ByVal triangleCount As Integer)
        Sub BuildFromTrianglesWithNormals(ByVal trianglesWithNormals As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), ByVal deduplicatedTriangleCount As Integer)
        ''' <summary>
        ''' Indexed builds take a flat Double vertex array and an Integer index array, with
        ''' numTriangles passed separately.
        ''' </summary>
        Sub BuildFromIndexed(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer)
        ''' <summary>
        ''' Each indexed overload has a Stride6 counterpart with the same parameter list.
        ''' </summary>
        Sub BuildFromIndexedStride6(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer)
        ''' <summary>
        ''' This overload adds an existing AxisAlignedBoundingBox and a Long hash value to the
        ''' indexed arguments.
        ''' </summary>
        Sub BuildFromIndexed(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBoxIn As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        Sub BuildFromIndexedStride6(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBoxIn As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        ''' <summary>
        ''' This overload also takes normalIndices and meshOffset, which come before numVertsPerFcn.
        ''' </summary>
        Sub BuildFromIndexed(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        Sub BuildFromIndexedStride6(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
        ''' <summary>
        ''' Unlike the Build methods, which are Subs, Optimize is a Function that returns a Long.
        ''' </summary>
        Function Optimize() As Long

    End Interface

End Namespace
