' Removes clipping planes from the scene, starts and ends point picking, and reapplies actor
' materials for rows of the model view. Clipping-plane removal changes two stores together: the
' bucket manager's viewport planes and the per-viewport entries in myViewportConfiguration. It
' first makes the engine current and, where asked, refreshes it at the end. The appearance methods
' map each row to its actor keys, find a rendered 3D or 2D actor among them and pass that actor's
' materials to the bucket manager for all of the row's keys.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.Units

' Members of palette3DBase.ClippingPlanes from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Remove all clipping planes existing on the scene.
    ''' </summary>
    Public Sub RemoveAllClippingPlanes()
        ' The engine is made current before any change and is refreshed only after both the bucket
        ' manager and every stored viewport configuration have lost their planes.
        Engine3D.MakeCurrent()

        bucketManager.RemoveClippingPlaneAllViewports()

        If myViewportConfiguration IsNot Nothing Then
            For Each p In myViewportConfiguration.Values
                p.SetClippingPlanes(Nothing)
            Next
        End If

        Engine3D.refresh()
    End Sub

    ''' <summary>
    ''' Start picking points from the scene
    ''' </summary>
    Public Sub StartPickingPoints()
        ' Picking is driven only by triggers sent to the engine; the trigger type carries the
        ' meaning, and the other arguments are zero, Nothing and empty.
        SendTriggerToEngine3D(TriggerType.pickPointsStart, 0, Nothing, String.Empty)
    End Sub

    ''' <summary>
    ''' End picking point from the scene mode
    ''' </summary>
    Public Sub EndPickingPoints()
        SendTriggerToEngine3D(TriggerType.pickPointsEnd, 0, Nothing, String.Empty)
    End Sub

    ''' <summary>
    ''' For each row, the first actor key that resolves to a rendered actor decides the materials;
    ''' the key is tried as 3D before 2D. Those materials are then applied to all keys of that row
    ''' at once, and Exit For stops the search. A 2D actor without materials ends the row with no
    ''' change, and a row whose actors are not rendered is left as it is.
    ''' </summary>
    Private Sub ResetAppearance(rows As RowViewCollection)
        For Each row As RowView In rows
            Dim keys As ActorKeyValueCollection = Nothing
            keys = New ActorKeyValueCollection(DirectCast(row.ModelRow.ReferenceGeometry, RowReferenceGeometry3D).ActorKeys)

            If keys IsNot Nothing AndAlso Engine3D.getRenderedActors() IsNot Nothing Then
                For Each actorID As Integer In keys
                    Dim materials3D As Dictionary(Of Geometry3DNodeBase, Double()) = Nothing
                    Dim foundActor3D As Actor3D = Nothing
                    Dim foundActor2D As Actor2D = Nothing

                    If DirectCast(Me.Model.Geometry3D.Actors, Actor3DCollection).TryGetActor(New Actor3DKey(actorID), foundActor3D) Then
                        If Engine3D.getRenderedActors().Contains(foundActor3D) Then
                            GetActorMaterials3D(foundActor3D, materials3D)
                            bucketManager.SetActorMaterials(Engine3D, keys, New ActorMaterials(materials3D))
                            Exit For
                        End If
                    ElseIf DirectCast(Me.Model.Geometry2D.Actors, Actor2DCollection).TryGetActor(New Actor2DKey(actorID), foundActor2D) Then
                        Dim materials2D As Double() = Nothing

                        If Engine3D.getRenderedActors().Contains(foundActor2D) Then
                            ActorHelper.GetActorMaterials2D(DirectCast(Me.ModelView, ModelView), DirectCast(Me.Model, Model), foundActor2D.Key.Value, materials2D)

                            If materials2D Is Nothing Then
                                Exit For
                            End If

                            bucketManager.SetActorMaterials(Engine3D, keys, New ActorMaterials(materials2D))
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Remove a clipping plane from the scene.
    ''' </summary>
    ''' <param name="clippingPlaneID">The clipping plane ID</param>
    ''' <param name="refresh">Force refresh the scene</param>
    Public Sub RemoveClippingPlane(clippingPlaneID As String, refresh As Boolean)
        Engine3D.MakeCurrent()

        ' Only the viewport of camera index 0 is affected: its entry is removed from each
        ' configuration that has clipping planes, and the bucket manager then drops the planes of
        ' index 0.
        Dim viewportID = bucketManager.GetViewportIDFromCameraIndex(0)

        If myViewportConfiguration IsNot Nothing Then
            For Each p In myViewportConfiguration.Values
                If p.HasClippingPlanes AndAlso p.BasicConfiguration.ContainsKey(viewportID) Then
                    p.BasicConfiguration.Remove(viewportID)
                End If
            Next
        End If

        bucketManager.RemoveClippingPlanes(0)

        If refresh Then
            Engine3D.refresh()
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as ResetAppearance, with each row taking the current materials of its
    ''' first rendered actor. The attribute's False flag gives callers a warning rather than an
    ''' error.
    ''' </summary>
    <Obsolete("Set rowview appearances instead", False)>
    Public Sub SetAppearance(rows As RowViewCollection, appearance As Appearance3D)
        For Each row As RowView In rows
            Dim keys As ActorKeyValueCollection = Nothing
            keys = New ActorKeyValueCollection(DirectCast(row.ModelRow.ReferenceGeometry, RowReferenceGeometry3D).ActorKeys)

            If keys IsNot Nothing AndAlso Engine3D.getRenderedActors() IsNot Nothing Then
                For Each actorID As Integer In keys
                    Dim materials3D As Dictionary(Of Geometry3DNodeBase, Double()) = Nothing
                    Dim foundActor3D As Actor3D = Nothing
                    Dim foundActor2D As Actor2D = Nothing

                    If DirectCast(Me.Model.Geometry3D.Actors, Actor3DCollection).TryGetActor(New Actor3DKey(actorID), foundActor3D) Then
                        If Engine3D.getRenderedActors().Contains(foundActor3D) Then
                            GetActorMaterials3D(foundActor3D, materials3D)
                            bucketManager.SetActorMaterials(Engine3D, keys, New ActorMaterials(materials3D))
                            Exit For
                        End If
                    ElseIf DirectCast(Me.Model.Geometry2D.Actors, Actor2DCollection).TryGetActor(New Actor2DKey(actorID), foundActor2D) Then
                        Dim materials2D As Double() = Nothing

                        If Engine3D.getRenderedActors().Contains(foundActor2D) Then
                            ActorHelper.GetActorMaterials2D(DirectCast(Me.ModelView, ModelView), DirectCast(Me.Model, Model), foundActor2D.Key.Value, materials2D)

                            If materials2D Is Nothing Then
                                Exit For
                            End If

                            bucketManager.SetActorMaterials(Engine3D, keys, New ActorMaterials(materials2D))
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegates to the two-argument overload, then refreshes the engine only when render is True.
    ''' </summary>
    <Obsolete("Set rowview appearances instead", False)>
    Public Sub SetAppearance(rows As RowViewCollection, appearance As Appearance3D, render As Boolean)
        SetAppearance(rows, appearance)

        If render Then
            Engine3D.refresh()
        End If
    End Sub

End Class
End Namespace
