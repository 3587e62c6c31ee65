' Turns model-view, player and data-model events into work on Engine3D, the 3D bucket manager and
' the rendered-actor list. Most handlers return without effect until isReadyForEvents is true;
' _actor2DGeomChanged does not check it. Three shared flags link handlers into chains.
' _viewerLoadChanged sets _activatingModelViewChain during a reload, and the next
' _configurationChanged clears it and skips its own reload. _reloadingProjectChain is also set on
' reload, and _updatingClassificationChain brackets classification processing. 2D actor changes
' are grouped by geometry node key, then sent to the engine as one add, one remove and one commit
' before the buckets are updated.
Imports Belritro.Simplebim.Developer.Core
Imports JalroNia.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinStatusBar
Imports Belritro.Simplebim.Developer.Core.DataCube.Primitives

' Members of Palette3DBase.ModelViewEvents from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Batches 2D actor changes. Add and Update both group the actor under its GeometryNodeKey and
    ''' record its key for bucket insertion. Update also queues the same actor for removal. Example:
    ''' Add(A, k1), Update(B, k1), Remove(C) give the map {k1: [A, B]}, the keys [A, B] and the
    ''' removal list [B, C].
    ''' </summary>
    Private Sub handleActor2DGeomChangeInternal(ByVal eventArgs As List(Of Actor2DGeometryChangedEventArgs))

        ' Actors that share a geometry node key are collected in one list, so addActors2D receives
        ' them grouped by shared geometry.
        Dim actor2DToUpdate As New Dictionary(Of Geometry2DNodeKey, List(Of Actor2D))
        Dim actor2DKey2add As New ActorKeyValueCollection
        Dim actorBaseToRemove As New List(Of ActorBase)
        Dim actor2DToAdd As List(Of Actor2D)

        ' Change types other than Add, Remove and Update fall through every branch and are
        ' ignored.
        For Each Actor2DGeometryChangedEventArgs As Actor2DGeometryChangedEventArgs In eventArgs

            If Actor2DGeometryChangedEventArgs.ChangeType = ActorChangeType.Add Then
                actor2DToAdd = Nothing
                ' TryGetValue either appends to the list already stored for this key or creates
                ' and stores a new one, so each key appears once in the map.
                If actor2DToUpdate.TryGetValue(Actor2DGeometryChangedEventArgs.Actor.GeometryNodeKey, actor2DToAdd) Then
                    actor2DToAdd.Add(Actor2DGeometryChangedEventArgs.Actor)
                Else
                    actor2DToAdd = New List(Of Actor2D)
                    actor2DToAdd.Add(Actor2DGeometryChangedEventArgs.Actor)
                    actor2DToUpdate.Add(Actor2DGeometryChangedEventArgs.Actor.GeometryNodeKey, actor2DToAdd)
                End If

                actor2DKey2add.Add(Actor2DGeometryChangedEventArgs.Actor.Key)
            ElseIf Actor2DGeometryChangedEventArgs.ChangeType = ActorChangeType.Remove Then
                actorBaseToRemove.Add(Actor2DGeometryChangedEventArgs.Actor)
            ElseIf Actor2DGeometryChangedEventArgs.ChangeType = ActorChangeType.Update Then
                actor2DToAdd = Nothing
                If actor2DToUpdate.TryGetValue(Actor2DGeometryChangedEventArgs.Actor.GeometryNodeKey, actor2DToAdd) Then
                    actor2DToAdd.Add(Actor2DGeometryChangedEventArgs.Actor)
                Else
                    actor2DToAdd = New List(Of Actor2D)
                    actor2DToAdd.Add(Actor2DGeometryChangedEventArgs.Actor)
                    actor2DToUpdate.Add(Actor2DGeometryChangedEventArgs.Actor.GeometryNodeKey, actor2DToAdd)
                End If

                actor2DKey2add.Add(Actor2DGeometryChangedEventArgs.Actor.Key)
                'add actors from transform dictionary into actorKeyCollectionToRemove, we'll remove them after adding new ones
                actorBaseToRemove.Add(Actor2DGeometryChangedEventArgs.Actor)
            End If

        Next

        ' addActors2D is skipped when nothing was added or updated, but removeActors below is
        ' called even with an empty list.
        If actor2DToUpdate.Count > 0 Then
            Me.Engine3D.addActors2D(actor2DToUpdate)
        End If

        Me.Engine3D.removeActors(actorBaseToRemove)

        ' The commit comes after both add and remove, so the engine applies the whole batch
        ' together before the buckets are touched.
        Me.Engine3D.CommitAllChanges()

        ' Bucket removals run before bucket additions. An updated actor appears in both lists, so
        ' it is re-added last rather than removed last.
        If actorBaseToRemove.Count > 0 Then Me._3DBucketManager.RemoveFromBucketsAll(actorBaseToRemove)

        If actor2DKey2add.Count > 0 Then Me._3DBucketManager.AddToBucketsAll(actor2DKey2add, False)
        ' Rendered actors are reloaded on every call, even for an empty batch.
        Me.ReloadRenderedActors(True)
        Return
    End Sub

    Private Sub _activeViewChanged(ByVal a As ModelView, ByVal e As EventArgs)
        If Me.isReadyForEvents() Then
            Me.reloadActiveModelView()
        End If
    End Sub

    ''' <summary>
    ''' Takes one of two paths. On ReloadingTime it clears the buckets and the viewport visible
    ''' objects, reloads the active view and sets _activatingModelViewChain, so the configuration
    ''' change that follows is skipped. Otherwise it recomputes the bucket transformations of the
    ''' actors already rendered.
    ''' </summary>
    Private Sub _viewerLoadChanged(ByVal a As SingleModelPlayer,
                    ByVal e As ModelViewReloadEventArgs)
        If Not Me.isReadyForEvents() Then Return

        If e.ReloadingTime Then
            Me._reloadingProjectChain = True
            Me._3DBucketManager.Clear()
            Me.EmptyVisibleObjectsFromViewportConfigurations()
            Me.reloadActiveModelView()
            ' The flag is set after reloadActiveModelView; _configurationChanged reads it and
            ' clears it.
            Me._activatingModelViewChain = True
            Return
        End If

        ' The Nothing check must come first, because the Count check calls getRenderedActors again
        ' and would fail on Nothing.
        If Me.Engine3D.getRenderedActors() Is Nothing Then Return
        If Me.Engine3D.getRenderedActors().Count <= 0 Then Return

        ' The buckets are emptied before UpdateActorsTransformation refills them from the rendered
        ' actors, and only then is the engine refreshed.
        Me._3DBucketManager.Clear()
        Me._3DBucketManager.UpdateActorsTransformation(Me._engine3D, Me.Engine3D.getRenderedActors())
        Me.Engine3D.refresh()
    End Sub

    ''' <summary>
    ''' After a layer renders, reloads the actors, refreshes the viewport, updates the buckets and
    ''' adds reference points for the model of the player's view, in that order.
    ''' </summary>
    Private Sub _3DLayerRendered(ByVal a As SingleModelPlayer, ByVal e As ModelViewActivateEventArgs)

        If Not Me.isReadyForEvents() Then Return

        Me.ReloadRenderedActors(True)
        Me.Refreshviewport()

        Me._3DBucketManager.updatewhilechanging(Me._engine3D)

        Me.addReferencePoints(a.View.Model)

    End Sub

    Private Sub _tableSelectionChanged(a As SingleModelPlayer,
                    e As TableViewSelectionChangedEventArgs)
        If Me.isReadyForEvents() Then
            Me.onTableSelectionChanged(a, e)
        End If
    End Sub

    Private Sub _rowViewSelectionChanged(a As SingleModelPlayer, e As RowViewSelectionChangedEventArgs)
        If Me.isReadyForEvents() Then
            Me.onRowViewSelectionChanged(a, e)
        End If
    End Sub

    ''' <summary>
    ''' When the model view is changed, something has probably changed about the classification
    '''  or appearance of objects
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnModelViewChanged(a As ModelView,
                    e As ModelViewChangeEventArgs)

        ' Events are sorted by type; event types other than these two are ignored.
        Dim rvClasifications As New List(Of RowViewClassificationEventArgs)
        Dim rvAppearances As New List(Of RowViewAppearance3DOverrideEventArgs)

        If Me.isReadyForEvents() Then

            Dim needRefresh As Boolean = False

            For Each changeEvent As EventArgs In e.ModelViewChangeEvents
                If TypeOf changeEvent Is RowViewAppearance3DOverrideEventArgs Then
                    rvAppearances.Add(DirectCast(changeEvent, RowViewAppearance3DOverrideEventArgs))
                ElseIf TypeOf changeEvent Is RowViewClassificationEventArgs Then
                    rvClasifications.Add(DirectCast(changeEvent, RowViewClassificationEventArgs))
                End If
            Next

            ' Appearance changes are handled before classification changes. needRefresh is set
            ' only here, so a batch with only classification changes neither clears the visible
            ' objects nor refreshes.
            If rvAppearances.Count > 0 Then
                Me._3DBucketManager.updatewhilechanging(Me.Engine3D, True)
                Me.handleAppearanceChange(rvAppearances)
                needRefresh = True
            End If

            If rvClasifications.Count > 0 Then
                Me.handleClassificationChange(rvClasifications)
            End If

            If needRefresh Then
                ' Visible objects are cleared only on the first viewport configuration.
                Me.Engine3D.getFirstViewport3DConfiguration().removeAllVisibleObjects()
                Me.Engine3D.refresh()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Calls updateRowsAppearance once per event, in event order; rows are not merged across
    ''' events.
    ''' </summary>
    Private Sub handleAppearanceChange(ByVal rvAppearanceChanges As List(Of RowViewAppearance3DOverrideEventArgs))

        Dim rvaEventArg As RowViewAppearance3DOverrideEventArgs

        For Each rvaEventArg In rvAppearanceChanges
            Me.updateRowsAppearance(rvaEventArg.Rows)
        Next
    End Sub

    ''' <summary>
    ''' Merges the rows of each classification into an added map and a removed map, so each
    ''' classification is processed once per direction, with additions before removals. Example:
    ''' Add(X, r1), Add(X, r2), Remove(Y, r3) give added {X: r1+r2} and removed {Y: r3}.
    ''' </summary>
    Private Sub handleClassificationChange(ByVal rvClasificationChanges As List(Of RowViewClassificationEventArgs))

        Me._updatingClassificationChain = True

        '2. categorize changes and add merge shapes into assignemnt collections - for sake of speed
        Dim addedlayerActors As New Dictionary(Of ClassificationBase, RowViewCollection)
        Dim removedActors As New Dictionary(Of ClassificationBase, RowViewCollection)

        Dim result As RowViewCollection
        For Each classificationArgs As RowViewClassificationEventArgs In rvClasificationChanges
            If classificationArgs.ClassificationWasAdded Then

                result = Nothing
                If addedlayerActors.TryGetValue(classificationArgs.Classification, result) Then
                    result.Merge(classificationArgs.Rows)
                Else
                    result = New RowViewCollection(classificationArgs.Rows)
                    addedlayerActors.Add(classificationArgs.Classification, result)
                End If

            Else

                result = Nothing
                If removedActors.TryGetValue(classificationArgs.Classification, result) Then
                    result.Merge(classificationArgs.Rows)
                Else
                    result = New RowViewCollection(classificationArgs.Rows)
                    removedActors.Add(classificationArgs.Classification, result)
                End If
            End If
        Next


        'process added categories
        If addedlayerActors.Count > 0 Then Me.processClassificationChange(True, addedlayerActors)
        'process removed categories
        If removedActors.Count > 0 Then Me.processClassificationChange(False, removedActors)

        Me._updatingClassificationChain = False


    End Sub

    ''' <summary>
    ''' Wraps the single event in a list so it goes through the batch handler; there is no readiness
    ''' check on this path.
    ''' </summary>
    Private Sub _actor2DGeomChanged(ByVal a As DataModel.Model, ByVal e As Actor2DGeometryChangedEventArgs)
        Me.handleActor2DGeomChangeInternal(New List(Of Actor2DGeometryChangedEventArgs) From {e})
    End Sub

    Private Sub _peelingchangeEvent(a As SingleModelPlayer,
                    e As DragDropLandedEventArgs)
        If Me.isReadyForEvents() Then
            Me.handlePeeling(a, e)
        End If
    End Sub

    ''' <summary>
    ''' Skips one configuration change right after a reload by consuming the flag. It also skips the
    ''' reload while the option is set, rows are selected and the selection mode is ISOLATEOBJECTS.
    ''' </summary>
    Private Sub _configurationChanged(ByVal a As SingleModelPlayer, ByVal e As EventArgs)
        If Not Me.isReadyForEvents() Then Return

        If Me._activatingModelViewChain Then
            Me._activatingModelViewChain = False
            Return
        End If

        Dim reload As Boolean = True

        ' AndAlso short-circuits, so SelectedRows.Count is read only when SelectedRows is not
        ' Nothing.
        If Me._reactToConfigurationChangeIfRowsSelected AndAlso
           Me.activePlayer.SelectedRows IsNot Nothing AndAlso
           Me.activePlayer.SelectedRows.Count > 0 AndAlso
           Me.EarSelection = SelectionMode.ISOLATEOBJECTS Then
            reload = False
        End If

        If reload Then
            Me.ReloadRenderedActors(True)
        End If
    End Sub

End Class
End Namespace
