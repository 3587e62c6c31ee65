Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper
    Private mActor As Actor3D
    ''' <summary>
    ''' Calculate the total area of the vertical surfaces
    ''' </summary>
    Public Function GetVerticalSurfaceArea(geometryName As String) As Double
        ' An actor without geometry has no vertical area, so 0 is returned instead of querying
        ' surfaces.
        If Not mActor.HasGeometry Then Return 0
        Dim sum As Double = 0
        Dim verticalSurfaces As List(Of Surface) = GetVerticalSurfaces(False, geometryName)
        ' A Nothing list and an empty list both yield an area of 0, the same as an actor without
        ' geometry.
        If verticalSurfaces Is Nothing Then Return 0
        If verticalSurfaces.Count > 0 Then
            For Each vertSurf In verticalSurfaces
                sum += vertSurf.GetArea
            Next
            Return sum
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Get the upward facing surface(s) with the highest maximum z
    ''' </summary>
    Public Function GetTopMostSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As List(Of Surface)
        Dim ls As New List(Of Surface)
        Dim curZSurf As Surface = Nothing
        Dim firstIteration As Boolean = True
        ' Without geometry the result is Nothing, but with geometry and no matching surfaces it is
        ' an empty list, so callers must handle both.
        If Not mActor.HasGeometry Then Return Nothing
        Dim zPositiveSurfaces = GetZPositiveSurfaces(transformed, geometryName, angle, equal)
        For Each surf In zPositiveSurfaces
            If firstIteration Then
                curZSurf = surf
                ls.Add(curZSurf)
                firstIteration = False
            Else
                ' Heights are compared with exact Double equality, so only surfaces with identical
                ' GetZMax are kept together; all of them are returned, in enumeration order.
                If curZSurf.GetZMax = surf.GetZMax Then
                    ls.Add(surf)
                ElseIf curZSurf.GetZMax < surf.GetZMax Then
                    ls.Clear()
                    curZSurf = surf
                    ls.Add(curZSurf)
                End If
            End If
        Next
        Return ls
    End Function
    ''' <summary>
    ''' Get normal of top surface with largest area
    ''' </summary>
    Public Function GetLargestTopSurfaceDirection(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As VertexNormal3D
        If Not mActor.HasGeometry Then Return Nothing
        Dim zPosSurfaces = GetZPositiveSurfaces(transformed, geometryName, angle, equal)
        Dim largestSurface As Surface = Nothing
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
                ' Strict comparison, so on equal areas the earliest surface stays the largest.
                If largestArea < area Then
                    largestSurface = surf
                    largestArea = area
                End If
            End If
        Next
        If largestSurface IsNot Nothing Then
            ' Returns the first normal with a positive Zn in key order, and Nothing when the
            ' largest surface has none.
            For Each key In largestSurface.GetNormals.Keys
                If key.Zn > 0 Then Return key
            Next
        End If
        Return Nothing
    End Function
    Public Function GetBottomMostSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As List(Of Surface)
        Dim ls As New List(Of Surface)
        Dim curZSurf As Surface = Nothing
        Dim firstIteration As Boolean = True
        If Not mActor.HasGeometry Then Return Nothing
        Dim zNegSurfaces = GetZNegativeSurfaces(transformed, geometryName, angle, equal)
        For Each surf In zNegSurfaces
            If firstIteration Then
                curZSurf = surf
                ls.Add(curZSurf)
                firstIteration = False
            Else
                ' Mirrors the top-most search: every surface sharing the exact lowest GetZMin is
                ' kept, and a strictly lower one restarts the list.
                If curZSurf.GetZMin = surf.GetZMin Then
                    ls.Add(surf)
                ElseIf curZSurf.GetZMin > surf.GetZMin Then
                    ls.Clear()
                    curZSurf = surf
                    ls.Add(curZSurf)
                End If
            End If
        Next
        Return ls
    End Function
    Public Function GetLeftMostSurface(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As Surface
        Dim leftMostSurface As Surface = Nothing
        Dim isFirst As Boolean = True
        If Not mActor.HasGeometry Then Return Nothing
        ' Among negative-Y-facing surfaces, keeps the one with the smallest GetMinX; on ties the
        ' earlier one stays.
        Dim ySurfaces = GetYNegativeSurfaces(transformed, geometryName, angle, equal)
        For Each surf In ySurfaces
            If isFirst Then
                leftMostSurface = surf
                isFirst = False
            Else
                If leftMostSurface.GetMinX > surf.GetMinX Then
                    leftMostSurface = surf
                End If
            End If
        Next
        Return leftMostSurface
    End Function
    Public Function GetRightMostSurface(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As Surface
        Dim rightmostSurface As Surface = Nothing
        Dim isFirst As Boolean = True
        If Not mActor.HasGeometry Then Return Nothing
        ' Among positive-Y-facing surfaces, keeps the one with the largest GetMaxX; on ties the
        ' earlier one stays.
        Dim ySurf = GetYPositiveSurfaces(transformed, geometryName, angle, equal)
        For Each surf In ySurf
            If isFirst Then
                rightmostSurface = surf
                isFirst = False
            Else
                If rightmostSurface.GetMaxX < surf.GetMaxX Then
                    rightmostSurface = surf
                End If
            End If
        Next
        Return rightmostSurface
    End Function
    Public Function GetLargestSurfaceNormal() As VertexNormal3D
        Dim largestSurface As Surface = GetLargestSurface(String.Empty)
        If largestSurface IsNot Nothing Then
            ' Returns whichever normal the Keys enumeration yields first; when the surface has
            ' several, this order decides the result.
            For Each key In largestSurface.GetNormals.Keys
                Return key
            Next
        End If
        Return Nothing
    End Function
    Public Function GetLargestSurface(geometryName As String) As Surface
        Dim largestSurface As Surface = Nothing
        Dim isFirst As Boolean = True
        Dim largestArea As Double = 0
        ' Returns Nothing both without geometry and when no surface is enumerated.
        If Not mActor.HasGeometry Then Return Nothing
        Dim surfaces = mActor.GetSurfaces(False, True, geometryName)
        For Each surf In surfaces
            Dim area As Double = 0
            If isFirst Then
                largestSurface = surf
                largestArea = largestSurface.GetArea
                isFirst = False
            Else
                area = surf.GetArea
                If largestArea < area Then
                    largestSurface = surf
                    largestArea = area
                End If
            End If
        Next
        Return largestSurface
    End Function
    Public Function GetXPositiveSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As List(Of Surface)
        If Not mActor.HasGeometry Then Return Nothing
        Dim returnSurfaces As New List(Of Surface)
        ' The angle is taken in degrees and passed on as its cosine, so 60 gives 0.5, 0 gives 1
        ' and 90 gives 0; GetNormalSurfaces receives the cosine, not the angle.
        Dim cos As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        Return GetNormalSurfaces(Axis.XPositive, cos, equal, transformed, geometryName)
    End Function
    Public Function GetXNegativeSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As List(Of Surface)
        ' As with the positive direction, the degrees are turned into a cosine before the surface
        ' filter runs.
        If Not mActor.HasGeometry Then Return Nothing
        Dim returnSurfaces As New List(Of Surface)
        Dim cos As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        Return GetNormalSurfaces(Axis.XNegative, cos, equal, transformed, geometryName)
    End Function
    Public Function GetYPositiveSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As List(Of Surface)
        If Not mActor.HasGeometry Then Return Nothing
        Dim returnSurfaces As New List(Of Surface)
        Dim cos As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        Return GetNormalSurfaces(Axis.YPositive, cos, equal, transformed, geometryName)
    End Function
    Public Function GetYNegativeSurfaces(transformed As Boolean, geometryName As String, angle As Double, equal As Boolean) As List(Of Surface)
        If Not mActor.HasGeometry Then Return Nothing
        Dim returnSurfaces As New List(Of Surface)
        Dim cos As Double = System.Math.Cos(Matrix4.Deg2rad(angle))
        Return GetNormalSurfaces(Axis.YNegative, cos, equal, transformed, geometryName)
    End Function
End Class
End Namespace
