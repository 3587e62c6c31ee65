' Moves actors in and out of the bucket and maps its highlighted or selected actors to mother
' rows. Removal takes the keys out of the rendered, visible, selected and highlighted sets and
' hides them. When any removed key had been rendered, the actors still rendered are passed to
' setBucketOrigin. Adding from a drag-and-drop wrapper can rename the bucket first and then hands
' the actor keys to another AddToBucket overload.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

' Members of Bucket3D.Update from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        Public Function TryGetMotherRowsForHighlighted(ByRef motherRows As RowViewCollection) As Boolean

            ' motherRows is left unchanged when nothing is highlighted.
            If Not HasHighlightedObjects() Then
                Return False
            End If

            ' True is returned once highlighted objects exist, even if the resulting collection is
            ' empty.
            motherRows = DirectCast(getModel().GetMotherRows(highlightedObjects), RowViewCollection)

            Return True

        End Function

        Public Sub RemoveFromBucket(ByVal dragAndDropWrapper As DragDropWrapper)

            ' Wrappers that carry no actors are ignored.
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
                ' Every passed key is hidden, including keys that were in none of the bucket's
                ' sets.
                setVisibility(key, False)
            Next

            ' IsFitted is cleared only when no rendered actor remains.
            If renderedObjects.Count = 0 Then
                IsFitted = False
            End If
            If wasVisible Then

                components3D = getModel().Model.ReferenceGeometry3D.Actors
                components2D = getModel().Model.ReferenceGeometry2D.Actors
                removedActors = New HashSet(Of ActorBase)
                ' The set holds the actors still rendered, found among 3D actors first and then 2D
                ' actors; keys found in neither are skipped. If none remain, an empty set is
                ' passed on.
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

        Public Function TryGetMotherRowsForSelected(ByRef motherRows As RowViewCollection) As Boolean

            If Not HasSelectedObjects() Then
                Return False
            End If

            ' Selected rows come through the model view, while highlighted rows come through the
            ' model.
            motherRows = DirectCast(_modelview.GetActorMotherRows(selectedObjects), RowViewCollection)

            Return True

        End Function


        Public Sub AddToBucket(ByVal dragAndDropWrapper As DragDropWrapper, ByVal setName As Boolean)


            ' The name changes only when asked and when the wrapper supplies a non-empty name. A
            ' wrapper without an actor key collection can still rename the bucket.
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
