' Updates the 3D buckets of each viewport when a model player reports a selection change and
' carries out the palette's context-menu commands. Table and row selection events both end in
' handleSelectionChanged. When Ear is on and _flag_wasEarHidingEnabled is clear, it loops over
' viewports 0 to _numberOfViewports - 1 and applies the EarSelection mode to each viewport's
' bucket. Context-menu actions and the parameterless replay methods act only on the bucket of
' Engine3D's current viewport. Every selection pass clears the flag at its end, so setting it
' skips at most the next pass.
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.VirtualObjects
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Utils.dxfTextfile
Imports Belritro.Simplebim.Developer.Desktop.Forms
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.O3DAREF

' Members of palette3DBase.BucketFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Every row of every TableView in the event is gathered into one RowViewCollection, so a
        ''' selection that spans several tables is handled in a single pass.
        ''' </summary>
        Protected Overridable Sub handleTableSelectedEvent(source As SingleModelPlayer, e As TableViewSelectionChangedEventArgs)
            Dim rows As New RowViewCollection()
            Dim i As TableView
            Dim row As RowView

            For Each i In e
                For Each row In i
                    rows.Add(row)
                Next
            Next
            handleSelectionChanged(source, rows, e.selectionChangeType)
            _flag_wasEarHidingEnabled = False
        End Sub

        Protected Overridable Sub handleRowSelectedEvent(source As SingleModelPlayer, e As RowViewSelectionChangedEventArgs)
            ' The row event args go into a RowViewCollection, so row selections take the same path
            ' as table selections.
            handleSelectionChanged(source, New RowViewCollection(e), e.selectionChangeType)
        End Sub

        Private Sub handleSelectionChanged(source As SingleModelPlayer, selection As RowViewCollection, selectionChange As SelectionChangeType)
            Dim vSelectionProperties As ActorKeyValueCollection
            Dim bucket As Bucket3D
            Dim i As Integer

            vSelectionProperties = New ActorKeyValueCollection()
            bucket = Nothing

            ' No viewport changes unless Ear is set and the flag is clear. Earbuds are cleared
            ' once here, before the loop, not once per viewport.
            If Ear And Not _flag_wasEarHidingEnabled Then
                clearEarbuds(_3dBuckets, Engine3D, True)

                ' Viewport indices double as bucket keys, and a viewport with no bucket is
                ' skipped. Each viewport is made active on Engine3D before its bucket is changed
                ' and refreshed.
                For i = 0 To _numberOfViewports - 1
                    If _3dBuckets.TryGetBucket(i, bucket) Then
                        Engine3D.SetActiveViewport(i)

                        ' Clear, Reset and Empty act the same for SELECTOBJECTS and REVEALOBJECTS.
                        ' They differ only for ISOLATEOBJECTS: Clear does nothing and skips the
                        ' refresh, Reset calls ShowAll, and Empty calls clearIsolation.
                        If selectionChange = SelectionChangeType.Clear Then
                            Select Case EarSelection
                                Case SelectionMode.SELECTOBJECTS
                                    bucket.setVisibility(True, True)
                                    Engine3D.refreshViewport(i)
                                Case SelectionMode.ISOLATEOBJECTS
                                Case SelectionMode.REVEALOBJECTS
                                    bucket.setVisibility(True, True)
                                    bucket.HideAll()
                                    Engine3D.refreshViewport(i)
                            End Select

                            ' With AutoZoom, the whole view is fitted after the reset, because no
                            ' selection is left to zoom to.
                            If ConfigurationObject.AutoZoom Then
                                fitView(i)
                                Engine3D.refreshViewport(i)
                            End If
                        ElseIf selectionChange = SelectionChangeType.Reset Then
                            Select Case EarSelection
                                Case SelectionMode.SELECTOBJECTS
                                    bucket.setVisibility(True, True)
                                    Engine3D.refreshViewport(i)
                                Case SelectionMode.ISOLATEOBJECTS
                                    bucket.ShowAll()
                                    Engine3D.refreshViewport(i)
                                Case SelectionMode.REVEALOBJECTS
                                    bucket.setVisibility(True, True)
                                    bucket.HideAll()
                                    Engine3D.refreshViewport(i)
                            End Select

                            If ConfigurationObject.AutoZoom Then
                                fitView(i)
                                Engine3D.refreshViewport(i)
                            End If
                        ElseIf selectionChange = SelectionChangeType.Empty Then
                            Select Case EarSelection
                                Case SelectionMode.SELECTOBJECTS
                                    bucket.setVisibility(True, True)
                                    Engine3D.refreshViewport(i)
                                Case SelectionMode.ISOLATEOBJECTS
                                    bucket.clearIsolation()
                                    Engine3D.refreshViewport(i)
                                Case SelectionMode.REVEALOBJECTS
                                    bucket.setVisibility(True, True)
                                    bucket.HideAll()
                                    Engine3D.refreshViewport(i)
                            End Select

                            If ConfigurationObject.AutoZoom Then
                                fitView(i)
                                Engine3D.refreshViewport(i)
                            End If
                        Else
                            'get the set of actors in the selection
                            vSelectionProperties = CType(ActorResolver.getActorKeys(selection), ActorKeyValueCollection)

                            ' SELECTOBJECTS highlights the keys, or makes everything visible when
                            ' there are none. ISOLATEOBJECTS does nothing on an empty set, so the
                            ' previous isolation stays. REVEALOBJECTS hides all objects unless
                            ' Ghosted, then selects the keys; with no keys it shows everything and
                            ' then hides all.
                            Select Case EarSelection
                                Case SelectionMode.SELECTOBJECTS
                                    If vSelectionProperties.Count > 0 Then
                                        bucket.setSelection(vSelectionProperties)
                                        Engine3D.refreshViewport(i)
                                    Else
                                        bucket.setVisibility(True, True)
                                        Engine3D.refreshViewport(i)
                                    End If
                                Case SelectionMode.ISOLATEOBJECTS
                                    If vSelectionProperties.Count > 0 Then
                                        bucket.isolateObjects(vSelectionProperties)
                                        Engine3D.refreshViewport(i)
                                    End If
                                Case SelectionMode.REVEALOBJECTS
                                    If vSelectionProperties.Count > 0 Then
                                        If Not Ghosted Then
                                            bucket.HideAll()
                                        End If
                                        bucket.setSelection(vSelectionProperties)
                                        Engine3D.refreshViewport(i)
                                    Else
                                        bucket.setVisibility(True, True)
                                        bucket.HideAll()
                                        Engine3D.refreshViewport(i)
                                    End If
                            End Select

                            If ConfigurationObject.AutoZoom Then
                                ' SELECTOBJECTS and REVEALOBJECTS zoom to the selection, even when
                                ' it is empty. ISOLATEOBJECTS and any other mode fit the whole
                                ' view instead.
                                Select Case EarSelection
                                    Case SelectionMode.SELECTOBJECTS
                                        zoomSelection(i)
                                        Engine3D.refreshViewport(i)
                                    Case SelectionMode.REVEALOBJECTS
                                        zoomSelection(i)
                                        Engine3D.refreshViewport(i)
                                    Case SelectionMode.ISOLATEOBJECTS
                                        fitView(i)
                                        Engine3D.refreshViewport(i)
                                    Case Else
                                        fitView(i)
                                        Engine3D.refreshViewport(i)
                                End Select
                            End If
                        End If
                    End If
                Next
            End If
            ' The flag is cleared whether or not the loop above ran.
            _flag_wasEarHidingEnabled = False
        End Sub

        ''' <summary>
        ''' Acts on the bucket of the viewport Engine3D reports as current. If that viewport has no
        ''' bucket, the method returns at once and leaveContextMenu is not raised.
        ''' </summary>
        Private Sub contextMenu_Action(evt As ContextMenuEventType)
            Dim leaveMenu As Boolean
            Dim viewport As Integer
            Dim bucket As Bucket3D

            ' The menu is left after every action by default. Only Forward and Rewind set this to
            ' False, so the menu stays open for repeated stepping.
            leaveMenu = True
            bucket = Nothing
            viewport = Engine3D.getCurrentViewport()
            Engine3D.SetActiveViewport(viewport)
            If Not _3dBuckets.TryGetBucket(viewport, bucket) Then
                Exit Sub
            End If

            Select Case evt
                ' Expand performs no action, but it still leaves the menu.
                Case ContextMenuEventType.Expand
                Case ContextMenuEventType.Forward
                    replayNext()
                    Engine3D.refreshViewport(viewport)
                    leaveMenu = False
                Case ContextMenuEventType.Rewind
                    replayPrevious()
                    Engine3D.refreshViewport(viewport)
                    leaveMenu = False
                Case ContextMenuEventType.ShowAll
                    bucket.ShowAll()
                    Engine3D.refreshViewport(viewport)
                Case ContextMenuEventType.HideSelected
                    bucket.hideSelected()
                    Engine3D.refreshViewport(viewport)
                Case ContextMenuEventType.IsolateSelected
                    bucket.isolateSelected()
                    bucket.updateView()
                    Engine3D.refreshViewport(viewport)
                Case ContextMenuEventType.SelectAll
                    bucket.selectAll()
                    ' The selection is published after selectAll, so listeners get the whole
                    ' bucket's objects as selected.
                    publishSelection()
                    Engine3D.refreshViewport(viewport)
                    leaveMenu = True
                Case ContextMenuEventType.ZoomSelected
                    ' ZoomSelected and FitAll call bucket.updateView, not
                    ' Engine3D.refreshViewport.
                    zoomSelection(viewport)
                    bucket.updateView()
                    leaveMenu = True
                Case ContextMenuEventType.FitAll
                    ' The view is reset before fitView, so the fit starts from the default camera
                    ' rather than the current one.
                    Engine3D.ResetView(viewport)
                    fitView(viewport)
                    bucket.updateView()
                Case ContextMenuEventType.Close
                    leaveMenu = True
            End Select

            If leaveMenu Then
                ' The leave event carries 0, Nothing and String.Empty, because no position, object
                ' or text goes with it.
                raiseMouseUserEvent(TriggerType.leaveContextMenu, 0, Nothing, String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Earbuds are shown for all of _3dBuckets on Engine3D when this mode is entered, and
        ''' hidden again by exitEARmode.
        ''' </summary>
        Friend Sub enterEARmode()
            showEarbuds(_3dBuckets, Engine3D)
        End Sub

        Friend Sub exitEARmode()
            hideEarbuds(_3dBuckets, Engine3D)
        End Sub

        ''' <summary>
        ''' Steps the replay of the current viewport's bucket one step back; a viewport without a
        ''' bucket is left unchanged. ReplayStep is read after Rewind and updateBucket, so the step
        ''' info shows the step just reached.
        ''' </summary>
        Friend Sub replayPrevious()
            Dim viewport As Integer
            Dim bucket As Bucket3D

            bucket = Nothing
            viewport = Engine3D.getCurrentViewport()
            If _3dBuckets.TryGetBucket(viewport, bucket) Then
                bucket.Rewind()
                updateBucket(bucket)
                showStepInfo(bucket.ReplayStep)
            End If
        End Sub

        ''' <summary>
        ''' Same sequence as the parameterless overload, but for a bucket the caller supplies. No
        ''' viewport lookup or Nothing check is done, so the caller must pass a real bucket.
        ''' </summary>
        Friend Sub replayPrevious(bucket As Bucket3D)
            bucket.Rewind()
            updateBucket(bucket)
            showStepInfo(bucket.ReplayStep)
        End Sub

        ''' <summary>
        ''' Mirror of replayPrevious using Forward: only the current viewport's bucket advances, and
        ''' the shown step is the one after the move.
        ''' </summary>
        Friend Sub replayNext()
            Dim viewport As Integer
            Dim bucket As Bucket3D

            bucket = Nothing
            viewport = Engine3D.getCurrentViewport()
            If _3dBuckets.TryGetBucket(viewport, bucket) Then
                bucket.Forward()
                updateBucket(bucket)
                showStepInfo(bucket.ReplayStep)
            End If
        End Sub

        ''' <summary>
        ''' Advances the given bucket directly. As with the Rewind overload, the bucket must not be
        ''' Nothing.
        ''' </summary>
        Friend Sub replayNext(bucket As Bucket3D)
            bucket.Forward()
            updateBucket(bucket)
            showStepInfo(bucket.ReplayStep)
        End Sub

End Class
End Namespace
