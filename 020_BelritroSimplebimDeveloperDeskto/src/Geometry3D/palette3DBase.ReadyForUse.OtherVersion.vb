' Connects the 3D engine and the palette window. It finishes model loading, handles drag and drop
' and resizing, and forwards window and engine events to StateMachine as triggers. It also applies
' model change events to the engine and the buckets. Drag handlers do nothing while bLoading is
' set, and finishModelLoading is what clears it. Batched model changes are split by event type and
' dispatched to the 3D and 2D transform and geometry handlers. The single-event handlers wrap
' their event into a one-item list so that they share the batch code.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of palette3DBase.ReadyForUse from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Fitting the view, setting ModelReady, and setting up buckets, labels and background
        ''' happen only when reference geometry exists. The status bar, the engine size and clearing
        ''' bLoading happen in every case, so drag events are accepted afterwards even without
        ''' geometry.
        ''' </summary>
        Private Sub finishModelLoading()
            If Me.Document.Model.ReferenceGeometry IsNot Nothing Then
                Engine3D.fitAll()
                setModified(False)
                ' ModelReady is set to True before buckets and labels are initialised.
                ModelReady = True
                initializeBuckets()
                initializeLabels()
                Me.Engine3D.setBackGroundColor(ConfigurationObject.BackgroundColor)
            End If

            Me.StatusBar.Visible = ConfigurationObject.ShowStatusBar
            Me.Engine3D.resize(Me.Width, AvailableHeight)

            If RendererType = Renderer.Software Then
                bucketManager.Initialize(Me.Engine3D)
            End If

            bLoading = False
        End Sub

        Private Sub moveTemplate()
            moveModel()
        End Sub

        ''' <summary>
        ''' Looks up the bucket at the engine's current bucket index. When no bucket has that index,
        ''' nothing happens.
        ''' </summary>
        Private Sub addBucketRelations()

            Dim val As Integer
            val = Me.Engine3D.getBucketIndex

            Dim bucket As Bucket3D = Nothing

            If Me.bucketManager.TryGetBucket(val, bucket) Then
                bucket.AddToAllActors()
            End If

        End Sub

        ''' <summary>
        ''' beginDrag fires only on the tick where the counter exactly equals the delay. The counter
        ''' is not reset here, so a counter already past the delay never starts a drag.
        ''' </summary>
        Private Sub dragStepElapsed()
            currentDragStep += 1

            If currentDragStepDelay = currentDragStep Then
                beginDrag()
            End If
        End Sub

        Private Sub showCoordinates(ByVal coordinates As Double())
            Me.StatusHost.SetStatusText("", String.Format("", coordinates(0), coordinates(1), coordinates(2)))
        End Sub

        Private Sub paletteDragEnter(ByVal a As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            If Not bLoading Then
                handleDragEnter(a, e)
                StateMachine(TriggerType.dragAndDropEnter, 0, Nothing, String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' The drop is handled and reported to StateMachine first. Only after that, and only when
        ''' CommitOnDrop is set, is it committed.
        ''' </summary>
        Private Sub paletteDragDrop(ByVal a As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            If Not bLoading Then
                handleDragDrop(a, e)
                StateMachine(TriggerType.dragAndDropEnded, 0, Nothing, String.Empty)

                If Me.DropOptions.CommitOnDrop Then
                    commitDrop()
                End If
            End If
        End Sub

        ''' <summary>
        ''' The engine is sized to ClientSize.Width here, whereas finishModelLoading uses Width.
        ''' Each label set is rebuilt only when it is shown and its disposition data exists.
        ''' </summary>
        Private Sub palette3DbaseResize(a As Object, e As EventArgs)
            If Me.Engine3D IsNot Nothing Then
                Me.Engine3D.resize(Me.ClientSize.Width, AvailableHeight)
                Me.Engine3D.refresh()
            End If

            If Me._showTitles AndAlso dispositionTitles IsNot Nothing Then
                buildClickLabels()
            End If

            If Me._showDragAndDropTitles AndAlso dispositionTitlesDragAndDrop IsNot Nothing Then
                buildDragAndDropLabels()
            End If

            If Me._showLabels AndAlso dispositionLabels IsNot Nothing Then
                buildLinkLabels()
            End If

        End Sub

        ''' <summary>
        ''' This handler and the small ones after it each map one event to a StateMachine trigger
        ''' with a zero index and no data. Only measurementCreated passes text along.
        ''' </summary>
        Private Sub startNavigation()
            StateMachine(TriggerType.navige, 0, Nothing, String.Empty)
        End Sub

        Private Sub resetTrigger()
            StateMachine(TriggerType.doNothing, 0, Nothing, String.Empty)
        End Sub

        Private Sub measurementEnded(ByVal coordinates As Double())
            StateMachine(TriggerType.measurementEnd, 0, Nothing, String.Empty)
        End Sub

        Private Sub mouseWheelMoved()
            StateMachine(TriggerType.mouseWheel, 0, Nothing, String.Empty)
        End Sub

        Private Sub measurementCreated(ByVal text As String)
            StateMachine(TriggerType.measurementCreated, 0, Nothing, text)
        End Sub

        Private Sub enterPalette(ByVal a As Object, ByVal e As EventArgs)
            StateMachine(TriggerType.enterWindow, 0, Nothing, String.Empty)
        End Sub

        Private Sub paletteDragLeave(ByVal a As Object, ByVal e As EventArgs)
            StateMachine(TriggerType.dragAndDropLeave, 0, Nothing, String.Empty)
        End Sub

        Private Sub leavePalette(ByVal a As Object, ByVal e As EventArgs)
            StateMachine(TriggerType.leavePalette, 0, Nothing, String.Empty)
        End Sub

        ''' <summary>
        ''' Handles model changes.
        ''' </summary>
        Private Sub modelChanged(ByVal a As Model, ByVal e As ModelChangeEventArgs)

            ' Events are sorted into four lists by runtime type, and events of any other type are
            ' dropped.
            Dim transformationChanged3D = New List(Of Actor3DTransformationChangedEventArgs)
            Dim transformationChanged2D = New List(Of Actor2DTransformationChangedEventArgs)
            Dim geometryChanged3D = New List(Of Actor3DGeometryChangedEventArgs)
            Dim geometryChanged2D = New List(Of Actor2DGeometryChangedEventArgs)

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

            ' Transformations are dispatched before geometry changes, and 3D before 2D within each
            ' pair. An empty list is never passed on.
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
        ''' Added and Modified actors are grouped by GeometryNodeKey for one engine call, and a
        ''' Modified actor is also put on the removal list. For example, Added A and Modified B with
        ''' the same node key give actorsToAdd {K: [A, B]}, addedKeys [A.Key, B.Key] and
        ''' actorsToRemove [B].
        ''' </summary>
        Private Sub modelChanged3D(ByVal changes As List(Of Actor3DGeometryChangedEventArgs))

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

            If actorsToAdd.Count > 0 Then
                Engine3D.addActors3D(actorsToAdd)
            End If

            ' Removal and commit run even when both lists are empty. The buckets are updated only
            ' after the engine has committed, removals first, then additions.
            Engine3D.removeActors(actorsToRemove)
            Engine3D.CommitAllChanges()

            If actorsToRemove.Count > 0 Then
                bucketManager.RemoveFromBucketsAll(actorsToRemove)
            End If

            If addedKeys.Count > 0 Then
                bucketManager.AddToBucketsAll(addedKeys, False)
            End If

            ' The model is marked modified even when the batch held no Added, Deleted or Modified
            ' changes.
            setModified(True)

        End Sub

        Private Sub actor3DTransformationChanged(ByVal a As Model, ByVal e As Actor3DTransformationChangedEventArgs)

            ' The single event is wrapped in a one-item list so it goes through the same batch
            ' path as modelChanged.
            Dim transformationChangedList = New List(Of Actor3DTransformationChangedEventArgs)
            transformationChangedList.Add(e)

            Me.modelTransformed3D(transformationChangedList)

        End Sub

        ''' <summary>
        ''' Handles model 3D changes.
        ''' </summary>
        Private Sub actor3DGeometryChanged(ByVal a As Model, ByVal e As Actor3DGeometryChangedEventArgs)

            ' Same wrapping as actor3DTransformationChanged, here reusing modelChanged3D.
            Dim geometryChangedList = New List(Of Actor3DGeometryChangedEventArgs)
            geometryChangedList.Add(e)

            Me.modelChanged3D(geometryChangedList)

        End Sub

End Class
End Namespace
