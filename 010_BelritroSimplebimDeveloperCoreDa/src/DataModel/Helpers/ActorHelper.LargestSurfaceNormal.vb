' Finds an actor's largest surface by area and returns one of its normals. One method searches
' only the positive-Z surfaces and wants an upward normal; the other takes any normal of the
' overall largest surface. Both return Nothing when no surface or suitable normal is found.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper
    Private mActor As Actor3D
    ''' <summary>
    ''' Get normal of top surface with largest area
    ''' </summary>
    Public Function GetLargestTopSurfaceDirection(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As VertexNormal3D
        If Not mActor.HasGeometry Then Return Nothing
        Dim zPosSurfaces = GetZPositiveSurfaces(transformed, geometryName, angle, equal)
        Dim largestSurface As Surface = Nothing
        ' The first surface seeds the running maximum whatever its area, so any non-empty sequence
        ' yields a surface.
        Dim isFirst As Boolean = True
        Dim largestArea As Double = 0
        For Each surf In zPosSurfaces
            Dim area As Double = 0
            If isFirst Then
                largestSurface = surf
                largestArea = largestSurface.GetArea
                isFirst = False
            Else
                area = surf.GetArea
                ' The strict comparison keeps the earliest surface on ties, so areas 3, 5, 5
                ' select the second surface.
                If largestArea < area Then
                    largestSurface = surf
                    largestArea = area
                End If
            End If
        Next
        If largestSurface IsNot Nothing Then
            ' Returns the first normal key with positive Z; if the chosen surface has none, the
            ' method falls through to Nothing.
            For Each key In largestSurface.GetNormals.Keys
                If key.Zn > 0 Then Return key
            Next
        End If
        Return Nothing
    End Function
    Public Function GetLargestSurfaceNormal() As VertexNormal3D
        Dim largestSurface As Surface = GetLargestSurface(String.Empty)
        If largestSurface IsNot Nothing Then
            ' Returns the first key enumerated, with no check on its direction.
            For Each key In largestSurface.GetNormals.Keys
                Return key
            Next
        End If
        Return Nothing
    End Function
End Class
End Namespace
