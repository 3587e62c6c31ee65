Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper
        Function tetrahedron(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef d As Vector3, ByRef nrPointsSimplex As Integer, ByVal dir As Vector3) As Boolean
            'the vector to the origin from a
            Dim ao As Vector3 = -a
            Dim ab As Vector3 = b - a
            Dim ac As Vector3 = c - a
            'the normal of triangle a,b,c
            Dim abc As Vector3 = ab.Cross(ac)

            'Is the origin on the outer side of face abc
            If (abc.Dot(ao) > 0) Then
                Return checkTetrahedron(a, b, c, d, ao, ab, ac, abc, nrPointsSimplex, dir)
            End If

            Dim ad As Vector3 = d - a
            Dim acd As Vector3 = ac.Cross(ad)

            'Is the origin on the outer side of face acd
            If (acd.Dot(ao) > 0) Then
                ' Relabel so face acd goes through the same check as abc.
                b = c
                c = d
                ab = ac
                ac = ad
                abc = acd
                Return checkTetrahedron(a, b, c, d, ao, ab, ac, abc, nrPointsSimplex, dir)
            End If

            ' The cross products run in cyclic order, so adb faces the same way as abc and acd.
            Dim adb As Vector3 = ad.Cross(ab)

            'Is the origin on the outer side of face adb
            If (adb.Dot(ao) > 0) Then
                ' c takes the old b before b is overwritten; swapping these two assignments would
                ' lose the old b.
                c = b
                b = d
                ac = ab
                ab = ad
                abc = adb
                Return checkTetrahedron(a, b, c, d, ao, ab, ac, abc, nrPointsSimplex, dir)
            End If

            'the origin is inside the tetrahedron
            Return True
        End Function

        Function checkTetrahedron(ByRef a As Vector3, ByRef b As Vector3, ByRef c As Vector3, ByRef d As Vector3, ao As Vector3, ab As Vector3, ac As Vector3, abc As Vector3, ByRef nrPointsSimplex As Integer, ByRef dir As Vector3) As Boolean
            'If the origin is outside ab
            Dim nrAB As Vector3 = ab.Cross(abc)
            If (nrAB.Dot(ao) > 0) Then
                ' Old b moves into c before a overwrites b, so the kept edge ends up in b and c.
                c = b
                b = a
                dir = ab.Cross(ao)
                nrPointsSimplex = 2
                Return False
            End If

            'If the origin is outside ac
            Dim nrAC As Vector3 = abc.Cross(ac)
            If (nrAC.Dot(ao) > 0) Then
                ' c already holds the other end of edge ac, so only a moves.
                b = a
                dir = ac.Cross(ao)
                nrPointsSimplex = 2
                Return False
            End If

            'face choice
            d = c
            c = b
            b = a
            ' The origin is on the outer side of abc, so its normal points toward the origin.
            dir = abc
            nrPointsSimplex = 3
            Return False
        End Function

#Region "Misc Functions"

        Function support(ByVal a As List(Of Face), ByVal b As List(Of Face), ByVal dir As Vector3) As Vector3
            Dim va As Vector3 = FarthestPointInDirection(a, dir)
            Dim vb As Vector3 = FarthestPointInDirection(b, -dir)
            ' The difference is a point of the set a minus b, which holds the origin when the
            ' shapes overlap.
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
