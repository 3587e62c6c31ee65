' Gathers the 3D actors that a row's reference geometry points to by resolving each of its actor
' keys against the model's actor collection.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper


        ''' <summary>
        ''' Sets actors and returns True only when at least one key resolves; on False the ByRef
        ''' argument is left as the caller passed it.
        ''' </summary>
        Public Shared Function TryGetActors(ByVal row As Row, ByVal model As DataModel.Model, ByRef actors As List(Of Actor3D)) As Boolean
            Dim actorsList As New List(Of Actor3D)
            Dim keys As IEnumerable(Of ActorKey) = Nothing
            If row.HasReferenceGeometry Then
                ' DirectCast throws if the row's geometry is not a RowReferenceGeometry.
                keys = DirectCast(row.ReferenceGeometry, RowReferenceGeometry).ActorKeys
                For Each key As ActorKey In keys
                    Dim tempActor As Actor3D = Nothing
                    ' Unresolved keys are skipped silently, so three keys with one match give a
                    ' one-item list.
                    If model.ReferenceGeometry.Actors.TryGetActor(key, tempActor) Then
                        actorsList.Add(tempActor)
                    End If
                Next
            End If
            If actorsList.Count > 0 Then
                actors = actorsList
                Return True
            Else
                Return False
            End If
        End Function


    End Class
End Namespace
