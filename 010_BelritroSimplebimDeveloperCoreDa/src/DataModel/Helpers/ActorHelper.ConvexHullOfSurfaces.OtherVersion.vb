' Collects all points of the surfaces and picks the first point with the smallest Y as the anchor.
' The helper then moves that anchor to the front and sorts the remaining points with SortVertices.
' ConvertPointListToHullList turns the ordered list into the hull.
Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

' Members of ActorHelper.SurfacePoints.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    Public Function GetConvexHull(surfaces As List(Of Surface)) As List(Of Vertex3D)
        Dim hull As List(Of Vertex3D)
        Dim lowestPoint As Double
        Dim lowestPointIndex As Integer
        'Ermitteln Point mit kleinsten Y-Wert
        Dim pointList As New List(Of Vertex3D)
        pointList = ExtractPointsFromSurfacesList(surfaces)
        Dim lowestPointOfConvexhullList As Vertex3D
        lowestPointOfConvexhullList = Nothing

        ' n is the last index, so polygon holds one Y value per point; for example, 4 points give
        ' n = 3 and 4 slots. With no points the array is empty and polygon.Min throws.
        Dim n As Integer = pointList.Count - 1
        Dim polygon(n) As Double

        For i As Integer = 0 To n
            polygon(i) = pointList(i).Y
        Next


        lowestPoint = polygon.Min

        ' Because the loop variable is lowestPointIndex itself, Exit For leaves it at the first
        ' match. For Y values 3, 1, 2, 1 the minimum is 1 and index 1 is chosen.
        For lowestPointIndex = 0 To n
            'Erkennen des ersten Punkts
            If pointList(lowestPointIndex).Y = lowestPoint Then
                lowestPointOfConvexhullList = pointList(lowestPointIndex)
                Exit For
            End If

        Next

        Dim sortedPointList As List(Of Vertex3D) = StartSearchingForLineLoopStartingAtThePoint(pointList, lowestPointOfConvexhullList, lowestPointIndex)

        hull = New List(Of Vertex3D)

        hull = ConvertPointListToHullList(sortedPointList)
        Return hull
    End Function

    Private Function StartSearchingForLineLoopStartingAtThePoint(ByRef unsortedPointList As List(Of Vertex3D), lowestPointOfConvexhullList As Vertex3D, lowestPointIndex As Integer) As List(Of Vertex3D)
        Dim pointListWithFirstPointFirst As New List(Of Vertex3D)
        pointListWithFirstPointFirst.Add(lowestPointOfConvexhullList)

        For i As Integer = 0 To lowestPointIndex - 1
            pointListWithFirstPointFirst.Add(unsortedPointList(i))

        Next
        For i As Integer = lowestPointIndex + 1 To unsortedPointList.Count - 1
            pointListWithFirstPointFirst.Add(unsortedPointList(i))
        Next

        ' Sorting starts at index 1, so the anchor stays first.
        pointListWithFirstPointFirst.Sort(1, pointListWithFirstPointFirst.Count - 1, New VertexWithNextAndPreviousCalculator(Of Vertex3D)(
        AddressOf SortVertices))
        Return pointListWithFirstPointFirst
    End Function

End Class
End Namespace
