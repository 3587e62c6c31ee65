Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper


#Region "Geometry Methods"



    ''' <summary>
    ''' Gathers every triangle vertex of every surface as a point with z set to 0, and keeps only
    ''' one copy of equal points.
    ''' </summary>
    Private Function ExtractPointsFromSurfacesList(surfaces As List(Of Surface)) As List(Of Vertex3D)
        Dim pointList As New List(Of Vertex3D)

        For Each surface As Surface In surfaces
            For Each triangle As Triangle3DWithNormals In surface.Triangles
                AddUniquePoint(pointList, triangle.Vertex1)
                AddUniquePoint(pointList, triangle.Vertex2)
                AddUniquePoint(pointList, triangle.Vertex3)
            Next
        Next

        Return pointList
    End Function
    Private Shared Sub AddUniquePoint(pointList As List(Of Vertex3D), vertex As Vertex3DWithNormal)
        ' Height is dropped, so two vertices that differ only in z become the same point.
        Dim point As New Vertex3D(vertex.X, vertex.Y, 0)

        ' Contains compares through Vertex3D equality and scans the whole list, so each insert
        ' costs time in proportion to the list's length.
        If Not pointList.Contains(point) Then
            pointList.Add(point)
        End If
    End Sub



    Public Shared Function IsClockWisePolygon2D(points() As Double, pointsHaveZ As Boolean) As Boolean

        ' Passes False as the third argument of the three-parameter overload.
        Return IsClockWisePolygon2D(points, pointsHaveZ, False)
    End Function

#End Region

End Class
End Namespace
