Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

' Members of Bucket3D.2 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        ''' <summary>
        ''' When nothing is highlighted, motherRows is left unchanged and False is returned.
        ''' </summary>
        Public Function TryGetMotherRowsForHighlighted(ByRef motherRows As RowViewCollection) As Boolean

            If Not HasHighlightedObjects() Then
                Return False
            End If

            motherRows = DirectCast(getModel().GetMotherRows(highlightedObjects), RowViewCollection)

            Return True

        End Function

        Public Sub RemoveFromBucket(ByVal dragAndDropWrapper As DragDropWrapper)

            If dragAndDropWrapper.ContainsActors Then
                RemoveFromBucket(DirectCast(dragAndDropWrapper.Data, ActorKeyValueCollection))
            End If
        End Sub

        Public Sub RemoveFromBucket(ByVal actors As ActorKeyValueCollection)
            Dim wasVisible As Boolean = False
            Dim removedActors As HashSet(Of ActorBase)
            Dim components3D As Actor3DCollection
            Dim components2D As Actor2DCollection
            For Each key As Integer In actors

                If renderedObjects.Contains(key) Then
                    renderedObjects.Remove(key)

                    ' The origin is recomputed only if a rendered key was actually removed.
                    wasVisible = True

                End If
                If visibleObjects.Contains(key) Then
                    visibleObjects.Remove(key)
                End If
                If selectedObjects.Contains(key) Then
                    selectedObjects.Remove(key)
                End If
                If highlightedObjects.Contains(key) Then
                    highlightedObjects.Remove(key)
                End If
                ' Hiding is requested for every key passed, even keys this bucket never held.
                setVisibility(key, False)
            Next

            If renderedObjects.Count = 0 Then
                IsFitted = False
            End If
            If wasVisible Then

                components3D = getModel().Model.ReferenceGeometry3D.Actors
                components2D = getModel().Model.ReferenceGeometry2D.Actors
                removedActors = New HashSet(Of ActorBase)
                ' The origin is recomputed from the objects that are still rendered, not from the
                ' ones just removed.
                For Each key As Integer In renderedObjects
                    Dim c3d As Actor3D = Nothing
                    Dim c2d As Actor2D = Nothing

                    If components3D.TryGetActor(key, c3d) Then
                        removedActors.Add(c3d)
                    ElseIf components2D.TryGetActor(key, c2d) Then
                        removedActors.Add(c2d)
                    End If
                Next
                setBucketOrigin(removedActors)
            End If

        End Sub

        ''' <summary>
        ''' When there is no selection, motherRows is left unchanged and False is returned.
        ''' </summary>
        Public Function TryGetMotherRowsForSelected(ByRef motherRows As RowViewCollection) As Boolean

            If Not HasSelectedObjects() Then
                Return False
            End If

            motherRows = DirectCast(_modelview.GetActorMotherRows(selectedObjects), RowViewCollection)

            Return True

        End Function

        Public Sub AddToBucket(ByVal actors As ActorKeyValueCollection, ByVal visualize As Boolean)

            Dim addedActors As New HashSet(Of ActorBase)
            Dim existingActors As HashSet(Of ActorBase) = Nothing
            Dim components3D As Actor3DCollection
            Dim components2D As Actor2DCollection

            ' Without the component's rendered set nothing can be matched, so the whole call does
            ' nothing.
            existingActors = actor3DComponent.getRenderedActors

            If existingActors Is Nothing Then Exit Sub

            components3D = _modelview.Model.ReferenceGeometry3D.Actors
            components2D = _modelview.Model.ReferenceGeometry2D.Actors

            'FIND 2D/3D components of actors and add them to the Bucket
            For Each key As Integer In actors
                ' Keys already rendered skip the lookup and only have their visibility updated.
                If Not renderedObjects.Contains(key) Then
                    Dim comp3d As Actor3D = Nothing
                    Dim comp2d As Actor2D = Nothing

                    ' 3D is checked before 2D. A key is rendered only if its actor is already
                    ' among the component's rendered actors. Keys that fail this, or are found in
                    ' neither collection, are skipped and not marked visible.
                    If components3D.TryGetActor(key, comp3d) Then
                        If Not existingActors.Contains(comp3d) Then Continue For
                        renderedObjects.Add(key)
                        addedActors.Add(comp3d)
                    ElseIf components2D.TryGetActor(key, comp2d) Then
                        If Not existingActors.Contains(comp2d) Then Continue For
                        renderedObjects.Add(key)
                        addedActors.Add(comp2d)
                    Else
                        Continue For
                    End If

                End If

                If Not visibleObjects.Contains(key) Then
                    visibleObjects.Add(key)
                End If

                ' Without visualize the key is only recorded as visible; the viewport is not
                ' touched.
                If visualize Then
                    setVisibility(key, True)
                    If decoration3DMaterials.ContainsKey(key) Then
                        ApplyProperties(key)
                    End If
                End If

            Next

            ' The origin is recomputed only when new objects were rendered, not for keys that were
            ' already present.
            If addedActors.Count > 0 Then
                setBucketOrigin(addedActors)
            End If

        End Sub

        Private Sub setBucketOrigin(ByVal renderedActors As HashSet(Of ActorBase))

            Dim model As ModelView
            Dim modelAABB As AxisAlignedBoundingBox

            model = _modelview
            modelAABB = ActorHelper.GetModelAABB(model, renderedActors, Nothing)

            Dim originChanged As Boolean = False

            ' Each axis is handled on its own. An offset is taken only when the minimum lies
            ' beyond ±100000, and it is kept while it stays within 100000 of the new minimum. With
            ' XMin = 2500000 and offset 0 the offset becomes 2500000; a later XMin of 2550000
            ' leaves it there.
            If System.Math.Abs(modelAABB.XMin) > 100000 Then
                If displayOffset.mX = 0 OrElse System.Math.Abs(displayOffset.mX - modelAABB.XMin) > 100000 Then
                    displayOffset.mX = modelAABB.XMin
                    originChanged = True
                End If
            ElseIf displayOffset.mX <> 0 Then
                displayOffset.mX = 0
                originChanged = True
            End If

            If System.Math.Abs(modelAABB.YMin) > 100000 Then
                If displayOffset.mY = 0 OrElse System.Math.Abs(displayOffset.mY - modelAABB.YMin) > 100000 Then
                    displayOffset.mY = modelAABB.YMin
                    originChanged = True
                End If
            ElseIf displayOffset.mY <> 0 Then
                displayOffset.mY = 0
                originChanged = True
            End If

            If System.Math.Abs(modelAABB.ZMin) > 100000 Then
                If displayOffset.mZ = 0 OrElse System.Math.Abs(displayOffset.mZ - modelAABB.ZMin) > 100000 Then
                    displayOffset.mZ = modelAABB.ZMin
                    originChanged = True
                End If
            ElseIf displayOffset.mZ <> 0 Then
                displayOffset.mZ = 0
                originChanged = True
            End If

            ' A new offset moves every rendered object, so the full path sends the offset and all
            ' matrices. Otherwise only the matrices of the actors passed in are resent.
            If originChanged Then
                UpdateBucketFullFromModel(renderedActors)
            Else
                actor3DComponent.setActiveViewPort(viewPortIndex)

                For Each hR As ActorBase In renderedActors
                    Dim cA As Actor3D = Nothing
                    Dim cA2 As Actor2D = Nothing

                    If TypeOf hR Is Actor3D Then
                        cA = DirectCast(hR, Actor3D)
                        Dim matD3D As Double() = cA.TransformationMatrix
                        actor3DComponent.SetTransformationMatrix(viewPortIndex, cA.Key.Value, New Matrix4(matD3D))
                    ElseIf TypeOf hR Is Actor2D Then
                        cA2 = DirectCast(hR, Actor2D)
                        Dim matD2D As Double() = cA2.TransformationMatrix
                        actor3DComponent.SetTransformationMatrix(viewPortIndex, cA2.Key.Value, New Matrix4(matD2D))
                    End If
                Next
            End If
            ' Both branches only stage changes, and nothing shows until this commit.
            actor3DComponent.CommitAllChanges()

        End Sub

        Private Sub UpdateBucketFullFromModel(ByVal actorsToRender As HashSet(Of ActorBase))

            Dim modelComponents3D As Actor3DCollection = _modelview.Model.ReferenceGeometry3D.Actors
            Dim modelComponents2D As Actor2DCollection = _modelview.Model.ReferenceGeometry2D.Actors

            ' The offset has to be set before the matrices are resent so that they are shown
            ' relative to the new origin.
            actor3DComponent.SetRenderingOffset(viewPortIndex, displayOffset)
            actor3DComponent.setActiveViewPort(viewPortIndex)


#Region "render all actors in one batch"

            'Synchronize transformation matrices
            If actorsToRender IsNot Nothing AndAlso actorsToRender.Count = renderedObjects.Count Then
                For Each renderActor As ActorBase In actorsToRender
                    Dim c3d As Actor3D = Nothing
                    Dim c2d As Actor2D = Nothing
                    If TypeOf renderActor Is Actor3D Then
                        c3d = DirectCast(renderActor, Actor3D)
                        Dim transformMatrix3D As Double() = c3d.TransformationMatrix
                        actor3DComponent.SetTransformationMatrix(viewPortIndex, c3d.Key.Value, New Matrix4(transformMatrix3D))

                    ElseIf TypeOf renderActor Is Actor2D Then
                        c2d = DirectCast(renderActor, Actor2D)

                        Dim transformMatrix2D As Double() = c2d.TransformationMatrix
                        actor3DComponent.SetTransformationMatrix(viewPortIndex, c2d.Key.Value, New Matrix4(transformMatrix2D))
                    End If
                Next
            Else
                For Each key As Integer In renderedObjects
                    Dim c3d As Actor3D = Nothing
                    Dim c2d As Actor2D = Nothing

                    If modelComponents3D.TryGetActor(key, c3d) Then

                        Dim transformMatrix3D As Double() = c3d.TransformationMatrix
                        actor3DComponent.SetTransformationMatrix(viewPortIndex, c3d.Key.Value, New Matrix4(transformMatrix3D))

                    ElseIf modelComponents2D.TryGetActor(key, c2d) Then
                        Dim transformMatrix2D As Double() = c2d.TransformationMatrix
                        actor3DComponent.SetTransformationMatrix(viewPortIndex, c2d.Key.Value, New Matrix4(transformMatrix2D))

                    End If

                Next
            End If
#End Region

        End Sub

        Public Sub AddToBucket(ByVal dragAndDropWrapper As DragDropWrapper, ByVal setName As Boolean)


            ' The name changes only when both setName is set and the wrapper carries a display
            ' name.
            If setName Then
                If Not String.IsNullOrEmpty(dragAndDropWrapper.Name) Then
                    Name = dragAndDropWrapper.Name
                End If
            End If
            If dragAndDropWrapper.IsActorKeyCollection Then
                AddToBucket(dragAndDropWrapper.ActorKeyCollection, True)
            End If

        End Sub

End Class
End Namespace
