' Computes one kernel instance's geometry, copies its vertex and triangle buffers into managed
' arrays, and searches them for the largest surface normal. The kernel first recalculates the
' model and instance to report buffer sizes, and only then are arrays sized, pinned and handed
' over to be filled. The filled arrays and the conceptual face count go to
' GetLargestSurfaceNormal. It is tried with its seventh argument False first, and with True only
' if that finds nothing.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math.Double

' Members of ActorHelper.GeometryArrays.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    Public Shared Function TryGetLargestSurfaceNormalFromOwlInstance(owlModel As Long, owlInstance As Long, findOnlyZNormals As Boolean, largestAreaSoFar As Double, ByRef normal As Vector3, ByRef point As Vector3, ByRef largestAreaResult As Double) As Boolean

        Dim nrOfVertices As Long
        Dim nrOfTriangleIndices As Long
        Dim nrOfFaceIndices As Long

        Dim vertices As Double()
        Dim triangleIndices As Integer()
        Dim GCHandleVert As GCHandle
        Dim GCHandleTria As GCHandle

        Dim nrOfFaces As Long

        nrOfVertices = 0
        nrOfTriangleIndices = 0
        nrOfFaceIndices = 0

        GeometryKernel.UpdateOWL(owlModel, True)
        GeometryKernel.ClearedInstanceExternalBuffers(owlInstance)
        ' CalculateInstance reports the three counts ByRef, and the arrays below are sized from
        ' them, so this call must come before the allocation.
        GeometryKernel.CalculateInstance(owlInstance, nrOfVertices, nrOfTriangleIndices, nrOfFaceIndices)

        ' With no vertices or no triangle indices there is nothing to measure, so the function
        ' returns False and leaves normal, point and largestAreaResult as the caller passed them.
        If nrOfVertices = 0 Then
            Return False
        End If

        If nrOfTriangleIndices = 0 Then
            Return False
        End If

        'Initialize the vertices and indecies arrays
        vertices = New Double(CInt(nrOfVertices) * 6 - 1) {}
        triangleIndices = New Integer(CInt(nrOfTriangleIndices) - 1) {}

        ' Pinning stops the garbage collector moving the arrays while the kernel writes through
        ' raw addresses; the vertex array takes six doubles per vertex, so 4 vertices give 24
        ' doubles.
        GCHandleVert = GCHandle.Alloc(vertices, GCHandleType.Pinned)
        GCHandleTria = GCHandle.Alloc(triangleIndices, GCHandleType.Pinned)

        'Push to Instance Geometry
        GeometryKernel.UpdateInstanceVertexBuffer(owlInstance, GCHandleVert.AddrOfPinnedObject())
        GeometryKernel.UpdateInstanceIndexBuffer(owlInstance, GCHandleTria.AddrOfPinnedObject())

        GCHandleVert.Free()
        GCHandleTria.Free()

        'Get the number of conceptual faces
        nrOfFaces = 0
        nrOfFaces = GeometryKernel.GetConceptualFaceCnt(owlInstance)

        ' Both attempts share the same arrays, face count and largestAreaSoFar, differing only in
        ' the seventh argument; the second runs only when the first returns False.
        If GetLargestSurfaceNormal(owlInstance, vertices, triangleIndices, nrOfFaces, largestAreaSoFar, findOnlyZNormals, False, normal, point, largestAreaResult) Then
            Return True
        ElseIf GetLargestSurfaceNormal(owlInstance, vertices, triangleIndices, nrOfFaces, largestAreaSoFar, findOnlyZNormals, True, normal, point, largestAreaResult) Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
