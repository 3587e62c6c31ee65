' Surface searches driven by an angle. Each of the four FindSurface…Sin wrappers passes the angle
' through Cos2Sin and forwards the result, with the instance itself, to the matching
' FindSurface…XYZ test. FindSurfacesByNormal wraps a single normal in a dictionary and hands it to
' bfe. NoInlining keeps each wrapper as its own stack frame.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.Math.Double

' Members of ActorHelper.FindSurfaces.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceLargeSin(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        ' Only Cos2Sin's result is forwarded, not the raw angle; surfaceAxis and normal pass
        ' through unchanged.
        Return FindSurfaceLargeXYZ(Me, surfaceAxis, Cos2Sin(angle), normal)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceSin(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Return FindSurfaceXYZ(Me, surfaceAxis, Cos2Sin(angle), normal)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceEqualSin(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Return FindSurfaceEqualXYZ(Me, surfaceAxis, Cos2Sin(angle), normal)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfaceLargerSin(ByVal surfaceAxis As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Return FindSurfaceLargerXYZ(Me, surfaceAxis, Cos2Sin(angle), normal)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function FindSurfacesByNormal(ByVal normal As VertexNormal3D,
                     ByVal angles As Double(),
                     ByVal equal As Boolean, ByVal transformed As Boolean, ByVal geometryName As String) As List(Of Surface)
        ' The dictionary holds exactly one entry, valued False; the other arguments reach bfe
        ' unchanged.
        Dim normals As New Dictionary(Of VertexNormal3D, Boolean)
        normals.Add(normal, False)
        Return bfe(normals, angles, equal, transformed, geometryName)
    End Function

End Class
End Namespace
