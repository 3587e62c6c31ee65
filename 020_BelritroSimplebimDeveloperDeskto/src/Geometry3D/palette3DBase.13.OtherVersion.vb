Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of palette3DBase.13 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Scene setup runs only when reference geometry exists. The status bar, renderer bounds
        ''' and software bucket setup are applied even without it.
        ''' </summary>
        Private Sub finishModelLoading()
            If Me.Document.Model.ReferenceGeometry IsNot Nothing Then
                Engine3D.fitAll()
                setModified(False)
                ModelReady = True
                initializeBuckets()
                initializeLabels()
                Me.Engine3D.setBackGroundColor(ConfigurationObject.BackgroundColor)
            End If

            Me.StatusBar.Visible = ConfigurationObject.ShowStatusBar
            Me.Engine3D.resize(Me.Width, AvailableHeight)

            ' Buckets are initialized against the engine only for the software renderer.
            If RendererType = Renderer.Software Then
                bucketManager.Initialize(Me.Engine3D)
            End If

            ' Cleared last, so drag and drop stays blocked until every step above has finished.
            bLoading = False
        End Sub

        Private Sub moveTemplate()
            moveModel()
        End Sub

        Private Sub addBucketRelations()

            Dim val As Integer
            val = Me.Engine3D.getBucketIndex

            Dim bucket As Bucket3D = Nothing

            ' Does nothing when the engine's current index maps to no bucket.
            If Me.bucketManager.TryGetBucket(val, bucket) Then
                bucket.AddToAllActors()
            End If

        End Sub

        Private Sub dragStepElapsed()
            currentDragStep += 1

            ' Fires only on the tick where the counter equals the delay, so later ticks never
            ' start a second drag. Nothing here resets the counter.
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

        Private Sub paletteDragDrop(ByVal a As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            ' Drop handling and the commit run only outside loading. The commit follows the
            ' trigger, so the trigger sees the uncommitted drop.
            If Not bLoading Then
                handleDragDrop(a, e)
                StateMachine(TriggerType.dragAndDropEnded, 0, Nothing, String.Empty)

                If Me.DropOptions.CommitOnDrop Then
                    commitDrop()
                End If
            End If
        End Sub

        Private Sub palette3DbaseResize(a As Object, e As EventArgs)
            ' The renderer is resized and redrawn only once the engine exists.
            If Me.Engine3D IsNot Nothing Then
                Me.Engine3D.resize(Me.ClientSize.Width, AvailableHeight)
                Me.Engine3D.refresh()
            End If

            ' Labels are rebuilt only when their display flag is on and their layout dictionary
            ' exists. This makes a resize before initialization safe.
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

End Class
End Namespace
