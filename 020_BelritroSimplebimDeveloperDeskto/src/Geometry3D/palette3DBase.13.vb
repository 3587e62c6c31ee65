#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits System.Windows.Forms.UserControl

#Region "Fields"

        Private dispositionTitles As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
        Private dispositionTitlesDragAndDrop As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
        Private dispositionLabels As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)

        Private bucketManager As BucketManager

        ''' <summary>
        ''' While set, drag enter and drop are ignored; finishModelLoading clears it as its last
        ''' step.
        ''' </summary>
        Private bLoading As Boolean

        Private currentDragStepDelay As Integer
        Private currentDragStep As Integer

#End Region

#Region "Methods"

        Private Sub raiseModelLoaded()
            RaiseEvent ModelLoaded()
        End Sub






        Private Sub refreshView()
            Engine3D.Refresh()
        End Sub






#End Region

#Region "Event handlers"






#End Region


#Region "Model change processing"

        ''' <summary>
        ''' Handles model changes.
        ''' </summary>
        Private Sub modelChanged(ByVal a As Model, ByVal e As ModelChangeEventArgs)

            Dim transformationChanged3D = New List(Of Actor3DTransformationChangedEventArgs)
            Dim transformationChanged2D = New List(Of Actor2DTransformationChangedEventArgs)
            Dim geometryChanged3D = New List(Of Actor3DGeometryChangedEventArgs)
            Dim geometryChanged2D = New List(Of Actor2DGeometryChangedEventArgs)

            ' Events of any other type are ignored. Each typed handler below is called only with a
            ' non-empty list.
            For Each evt In e.ModelChangeEvents
                If TypeOf evt Is Actor3DGeometryChangedEventArgs Then
                    geometryChanged3D.Add(evt)
                ElseIf TypeOf evt Is Actor3DTransformationChangedEventArgs Then
                    transformationChanged3D.Add(evt)
                ElseIf TypeOf evt Is Actor2DGeometryChangedEventArgs Then
                    geometryChanged2D.Add(evt)
                ElseIf TypeOf evt Is Actor2DTransformationChangedEventArgs Then
                    transformationChanged2D.Add(evt)
                End If
            Next

            ' Transformations are applied before geometry changes, and 3D before 2D.
            If transformationChanged3D.Count > 0 Then
                Me.modelTransformed3D(transformationChanged3D)
            End If

            If transformationChanged2D.Count > 0 Then
                Me.modelTransformed2D(transformationChanged2D)
            End If

            If geometryChanged3D.Count > 0 Then
                Me.modelChanged3D(geometryChanged3D)
            End If

            If geometryChanged2D.Count > 0 Then
                Me.modelChanged2D(geometryChanged2D)
            End If

        End Sub

        ''' <summary>
        ''' Handles model 3D changes.
        ''' </summary>
        Private Sub actor3DGeometryChanged(ByVal a As Model, ByVal e As Actor3DGeometryChangedEventArgs)

            ' Wraps the single event so it goes through the same batch path as modelChanged.
            Dim geometryChangedList = New List(Of Actor3DGeometryChangedEventArgs)
            geometryChangedList.Add(e)

            Me.modelChanged3D(geometryChangedList)

        End Sub

        Private Sub modelChanged3D(ByVal changes As List(Of Actor3DGeometryChangedEventArgs))

            ' Groups the actors to add by geometry node key so the engine receives them per node.
            Dim actorsToAdd As New Dictionary(Of Geometry3DNodeKey, List(Of Actor3D))
            Dim addedKeys As New ActorKeyValueCollection
            Dim actorsToRemove As New List(Of ActorBase)

            For Each change In changes
                If change.ChangeType = ActorChangeType.Added Then
                    Dim actors As List(Of Actor3D) = Nothing
                    If actorsToAdd.TryGetValue(change.Actor.GeometryNodeKey, actors) Then
                        actors.Add(change.Actor)
                    Else
                        actors = New List(Of Actor3D)
                        actors.Add(change.Actor)
                        actorsToAdd.Add(change.Actor.GeometryNodeKey, actors)
                    End If
                    addedKeys.Add(change.Actor.Key)
                ElseIf change.ChangeType = ActorChangeType.Deleted Then
                    actorsToRemove.Add(change.Actor)
                ElseIf change.ChangeType = ActorChangeType.Modified Then
                    Dim actors As List(Of Actor3D) = Nothing
                    If actorsToAdd.TryGetValue(change.Actor.GeometryNodeKey, actors) Then
                        actors.Add(change.Actor)
                    Else
                        actors = New List(Of Actor3D)
                        actors.Add(change.Actor)
                        actorsToAdd.Add(change.Actor.GeometryNodeKey, actors)
                    End If
                    addedKeys.Add(change.Actor.Key)
                    actorsToRemove.Add(change.Actor)
                End If
            Next

            ' Both additions and removals are queued before the single commit below, so the scene
            ' updates once per batch.
            If actorsToAdd.Count > 0 Then
                Engine3D.addActors3D(actorsToAdd)
            End If

            ' Called even when the list is empty. Only the bucket update below is guarded by a
            ' count.
            Engine3D.removeActors(actorsToRemove)
            Engine3D.CommitAllChanges()

            ' Bucket removals run before additions, so a modified actor ends up back in its
            ' buckets rather than being dropped.
            If actorsToRemove.Count > 0 Then
                bucketManager.RemoveFromBucketsAll(actorsToRemove)
            End If

            If addedKeys.Count > 0 Then
                bucketManager.AddToBucketsAll(addedKeys, False)
            End If

            ' Marks the document modified on every call, even when the changes produced no
            ' additions or removals.
            setModified(True)

        End Sub

        Private Sub actor3DTransformationChanged(ByVal a As Model, ByVal e As Actor3DTransformationChangedEventArgs)

            Dim transformationChangedList = New List(Of Actor3DTransformationChangedEventArgs)
            transformationChangedList.Add(e)

            Me.modelTransformed3D(transformationChangedList)

        End Sub

#End Region

    End Class
End Namespace
