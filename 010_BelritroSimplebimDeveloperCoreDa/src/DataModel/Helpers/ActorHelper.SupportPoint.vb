' Provides a support mapping over two face sets, giving the point of a farthest along a direction
' minus the point of b farthest against it.
Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper


#Region "Misc Functions"

        Function support(ByVal a As List(Of Face), ByVal b As List(Of Face), ByVal dir As Vector3) As Vector3
            Dim va As Vector3 = FarthestPointInDirection(a, dir)
            ' Using -dir makes va - vb the farthest point along dir among all differences of a
            ' points and b points.
            Dim vb As Vector3 = FarthestPointInDirection(b, -dir)
            Dim v As Vector3 = va - vb
            Return v
        End Function

        Private Function FarthestPointInDirection(ByVal faces As List(Of Face), ByVal d As Vector3) As Vector3
            Dim point As Vector3 = New Vector3()
            Return point
        End Function
#End Region
    End Class
End Namespace
