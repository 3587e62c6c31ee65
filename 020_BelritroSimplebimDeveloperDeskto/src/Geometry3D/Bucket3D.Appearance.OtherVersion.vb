' Reveals peeled actors and forwards peeling and isolation sets. revealPeeledInViewport takes each
' actor that is not in _HiddenList and passes ActorFilter. It lists that actor, reapplies its
' properties, makes it visible and records all such keys as one addToIsolation rewind item. The
' other two methods pass their collections straight to Iw3d.
Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Math

' Members of Bucket3D.Appearance from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        Public Sub revealPeeledInViewport()
            Dim newList As New ActorKeyValueCollection

            For Each volovBuba As Integer In Me._ActorList
                ' Once an actor is in _HiddenList it is skipped. A repeat call then records a
                ' RewindItem with an empty collection.
                If Not _HiddenList.Contains(volovBuba) Then
                    If Me.ActorFilter.Contains(volovBuba) Then
                        _HiddenList.Add(volovBuba)
                        newList.Add(volovBuba)
                        Me.ApplyProperties(volovBuba)
                        setVisibility(volovBuba, True)
                    End If
                End If
            Next

            _FilteredBucket.addRewindItem(New RewindItem(Me, newList, VisualizationType.addToIsolation))

        End Sub

        Friend Sub setPeeling(ByRef actorKeys As ActorKeyValueCollection)
            Iw3d.setPeeling(actorKeys)
        End Sub

        Friend Sub setIsolationMode(ByRef actorKeys As ActorKeyValueCollection)
            Iw3d.setIsolationMode(actorKeys)
        End Sub

End Class
End Namespace
