' Turns a ribbon tool key into an action on the 3D palette: camera presets, viewer flag toggles,
' drag-and-drop and selection modes, clipping setup and reset, colour picking, notepad messages,
' and bucket visibility or selection. Control runs through one Select Case on the key. Most
' branches change state on Engine3D, BucketManager or ConfigurationObject and then call
' Engine3D.refresh so the viewport redraws. Keys with no matching case, and the key "0", do
' nothing. Branches share the bucketId and bucket locals and class fields such as lastColor,
' suppressToolEvents and the clipping flags.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Geometry3D.Collision
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Exchange
Imports Infragistics.Win.UltraWinTree

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

    ''' <summary>
    ''' Called with the key of the clicked ribbon tool; the key alone picks the action.
    ''' </summary>
    Public Sub RibbonToolClick(key As String) Implements Ribbon.IWithRibbonTab.RibbonToolClick
        ' Only branches that read Engine3D.SelectedBucketId point this at the selected bucket;
        ' elsewhere it keeps its default of 0.
        Dim bucketId As Integer
        ' Used only inside branches where TryGetBucket returned True.
        Dim bucket As Bucket3D = Nothing

        Select Case key
            ' Each camera preset sets the view and then refreshes, so the new camera is drawn at
            ' once.
            Case "Central"
                SetCentralView()
                Engine3D.refresh()

            Case "IsoSW"
                SetIsoSWView()
                Engine3D.refresh()

            Case "IsoSE"
                SetIsoSEView()
                Engine3D.refresh()

            Case "Top"
                SetTopView()
                Engine3D.refresh()

            Case "Sides"
                SetSidesView()
                Engine3D.refresh()

            Case "Back"
                SetBackView()
                Engine3D.refresh()

            Case "Front"
                ' Toggles axis display; this branch does not call refresh.
                ConfigurationObject.ShowAxes = Not ConfigurationObject.ShowAxes

            Case "Bottom"
                ' Shows the bucket currently selected in the engine, then redraws.
                bucketId = Engine3D.SelectedBucketId
                BucketManager.ShowBucket(bucketId)
                Engine3D.refresh()

            Case "Observe"
                ' bucketId is not assigned on this path, so the lookup uses 0, its value from the
                ' declaration.
                If BucketManager.TryGetBucket(bucketId, bucket) Then
                    bucket.ShowAll()
                End If

            Case "ZoomToFit"
                ' With a selection, RefreshSelection runs; without one, an info message is shown
                ' over the parent form.
                If HasSelection() Then
                    RefreshSelection()
                Else
                    Messages.ShowInfo(My.Resources.NoSelectionCaption, My.Resources.NoSelectionText, Me.ParentForm)
                End If

            Case "SetObjectRotationPoint"
                ' The flag is flipped first so that UpdateRotationPoint works from the new value.
                UseObjectRotationPoint = Not UseObjectRotationPoint
                UpdateRotationPoint()

            Case "DragAndDropModeTooltip"
                Me.DragAndDropMode = DragAndDropMode.Tooltip

            Case "DragAndDropModeData"
                Me.DragAndDropMode = DragAndDropMode.Data

            Case "DragAndDropModeObjects"
                Me.DragAndDropMode = DragAndDropMode.Objects

            Case "Lines"
                ' Turns edges on and ghosting off, then calls SetViewerMode and UpdateViewTools
                ' before the redraw.
                Engine3D.ShowEdges(True)
                Ghosted = False
                Engine3D.SetViewerMode()
                UpdateViewTools()
                Engine3D.refresh()

            Case "Simplebim"
                ' Two-state toggle: Simplebim becomes Viewer, and any other value becomes
                ' Simplebim.
                If ConfigurationObject.MouseModeValueGlobal = MouseModeType.Simplebim Then
                    ConfigurationObject.MouseModeValueGlobal = MouseModeType.Viewer
                Else
                    ConfigurationObject.MouseModeValueGlobal = MouseModeType.Simplebim
                End If

            Case "Perspective"
                ' The projection flag and the BucketManager visualization are changed together;
                ' the Parallel case does the same for orthogonal projection.
                ProjecttionPerspective = False
                BucketManager.SetVisualizationToPerspective(Engine3D)

            Case "Parallel"
                ProjecttionPerspective = True
                BucketManager.SetVisualizationToOrtogonal(Engine3D)

            Case "SelRect"
                RectSelection = Not RectSelection

            Case "Shoot"
                Shoot = Not Shoot

            Case "Fly"
                Fly = Not Fly

            Case "Ear"
                Ear = Not Ear

            Case "Ghosted"
                Ghosted = Not Ghosted

            ' Key "0" is matched and ignored.
            Case "0"

            Case "RotPoint"
                UseRotationPointInMovement = Not UseRotationPointInMovement

            Case "SelectObjects"
                ' These three keys only choose which selection mode EarSelection uses.
                EarSelection = SelectionMode.SELECTOBJECTS
            Case "IsolateObjects"
                EarSelection = SelectionMode.ISOLATEOBJECTS
            Case "RevealObjects"
                EarSelection = SelectionMode.REVEALOBJECTS

            Case "UndoClipping"
                ' clippingPending is set before the clipping is cleared and clippingReset after
                ' the tools are updated, so both flags bracket the reset.
                clippingPending = True
                BucketManager.ClearClipping()
                UpdateClippingTools()
                clippingReset = True

            Case "SetBoundingBox"
                ' Rebuilds clipping as six axis-aligned planes around the model's bounding box,
                ' each pushed outward by a margin.
                bucketId = Engine3D.SelectedBucketId
                BucketManager.ClearClipping()
                Dim box As AxisAlignedBoundingBox = BucketManager.GetModelAABB(Engine3D)
                ' If the box is flat on any axis, for example ZMin = ZMax, the branch returns with
                ' clipping already cleared and not re-enabled.
                If box.XMax - box.XMin = 0 OrElse box.YMax - box.YMin = 0 OrElse box.ZMax - box.ZMin = 0 Then
                    Return
                End If
                BucketManager.SetClippingEnabled(Engine3D, True)
                Dim offset As Double = 500
                ' The 500 is passed through ConvertLength between the model's length unit and
                ' millimetres, so the margin follows the model's unit.
                offset = ConvertLength(offset, New LengthUnit(DimensionalUnitName.Millimetre), Me.Model.Units.LengthUnit)

                ' Normals point out of the box, one per face, so each plane faces away from the
                ' model.
                Dim normalXMax As New Vector3(1, 0, 0)
                Dim normalXMin As New Vector3(-1, 0, 0)
                Dim normalYMax As New Vector3(0, 1, 0)
                Dim normalYMin As New Vector3(0, -1, 0)
                Dim normalZMax As New Vector3(0, 0, 1)
                Dim normalZMin As New Vector3(0, 0, -1)
                ' Each point only has to lie on its plane, so just the coordinate along the normal
                ' matters. For example, XMax = 10000 mm with a 500 mm margin puts the Right plane
                ' at x = 10500.
                Dim pointXMax As New Vector3(box.XMax + offset, box.YMin, box.ZMin)
                Dim pointXMin As New Vector3(box.XMin - offset, box.YMin, box.ZMin)
                Dim pointYMax As New Vector3(box.XMin, box.YMax + offset, box.ZMin)
                Dim pointYMin As New Vector3(box.XMin, box.YMin - offset, box.ZMin)
                Dim pointZMax As New Vector3(box.XMin, box.YMin, box.ZMax + offset)
                Dim pointZMin As New Vector3(box.XMin, box.YMin, box.ZMin - offset)

                ' After the first failure, AndAlso skips the remaining AddClippingPlane calls, so
                ' no further planes are added and only one debug line is written.
                Dim added As Boolean = True
                If Not BucketManager.AddClippingPlane(bucketId, "Right", normalXMax, pointXMax) Then
                    added = False
                    Debug.WriteLine("Clipping plane failed")
                End If
                If added AndAlso Not BucketManager.AddClippingPlane(bucketId, "Left", normalXMin, pointXMin) Then
                    added = False
                    Debug.WriteLine("Clipping plane failed")
                End If
                If added AndAlso Not BucketManager.AddClippingPlane(bucketId, "Back", normalYMax, pointYMax) Then
                    added = False
                    Debug.WriteLine("Clipping plane failed")
                End If
                If added AndAlso Not BucketManager.AddClippingPlane(bucketId, "Front", normalYMin, pointYMin) Then
                    added = False
                    Debug.WriteLine("Clipping plane failed")
                End If
                If added AndAlso Not BucketManager.AddClippingPlane(bucketId, "Top", normalZMax, pointZMax) Then
                    added = False
                    Debug.WriteLine("Clipping plane failed")
                End If
                If added AndAlso Not BucketManager.AddClippingPlane(bucketId, "Bottom", normalZMin, pointZMin) Then
                    added = False
                    Debug.WriteLine("Clipping plane failed")
                End If

                ' suppressToolEvents is held True only while ClippingTool is checked from code;
                ' BoundingBoxTool is checked outside that window.
                suppressToolEvents = True
                If Not ClippingTool.Checked Then
                    ClippingTool.Checked = True
                End If
                suppressToolEvents = False
                If Not BoundingBoxTool.Checked Then
                    BoundingBoxTool.Checked = True
                Else
                    ' When BoundingBoxTool is already checked, setting it does nothing, so the
                    ' plane frames are shown directly instead.
                    BucketManager.ShowAllClippingPlaneFrames(0)
                End If
                Engine3D.refresh()

            Case "CornerBBTopBack"
                ' Starts a trigger that waits for bounding-box point picks.
                StartTrigger(TriggerType.pickBBPointStart, 0, Nothing, String.Empty)

            Case "CornerBBTopLeft"
                ' Clears clipping both in BucketManager and in each stored viewport configuration
                ' before redrawing.
                bucketId = Engine3D.SelectedBucketId
                BucketManager.ClearClipping()
                If _viewportsConfiguration IsNot Nothing Then
                    For Each config As ViewportConfiguration In _viewportsConfiguration.Values
                        config.ClippingPlanes = Nothing
                    Next
                End If
                Engine3D.refresh()

            Case "CornerBBTopRight"
                Dim selectedRows As RowViewCollection = Nothing
                ' The picker opens only when something is selected.
                If HasSelection() Then
                    Dim dialog As New ColorPickerDialog()
                    ' The dialog starts with the last colour chosen if there is one; otherwise it
                    ' starts with the 3D appearance colour of the selected object, but only when
                    ' exactly one object is selected.
                    If Not lastColor.Equals(Color.Empty) Then
                        dialog.Color = lastColor
                    ElseIf TryGetSelectedObjects(Engine3D.getCurrentViewport(), selectedRows) Then
                        If selectedRows.Count = 1 Then
                            selectedRows.First().TryGetAppearance3DColor(dialog.Color)
                        End If
                    Else
                        dialog.Color = lastColor
                    End If
                    If Not lastCustomColor.IsEmpty Then
                        dialog.CustomColor = lastCustomColor
                    End If
                    ' AnyColor is set only when the dialog is neither fully open nor limited to
                    ' solid colours.
                    If Not dialog.FullOpen AndAlso Not dialog.SolidColorOnly Then
                        dialog.AnyColor = True
                    End If
                    dialog.ShowDialog()
                    ' Only a confirmed pick updates the remembered colours, reapplies the
                    ' selection and enables ApplyColorTool; cancelling changes nothing.
                    If dialog.ColorSelected Then
                        lastColor = dialog.Color
                        lastCustomColor = dialog.CustomColor
                        RefreshSelection()
                        ApplyColorTool.Enabled = True
                    End If
                Else
                    Messages.ShowInfo(My.Resources.NoSelectionCaption, My.Resources.NoSelectionText, Me.ParentForm)
                End If

            Case "CornerTopBack"
                ' Each of these keys shows a notepad message on the viewport control, tagged with
                ' a position word.
                ShowNotepadMessage(ViewportControl, NotepadID, "Right")
            Case "CornerTopLeft"
                ShowNotepadMessage(ViewportControl, NotepadID, "Left")
            Case "CornerTopRight"
                ShowNotepadMessage(ViewportControl, NotepadID, "Back")
            Case "CornerTopFront"
                ShowNotepadMessage(ViewportControl, NotepadID, "Front")

            Case "CornerBottomBack"
                ShowNotepadMessage(ViewportControl, NotepadID, "Center")
            Case "CornerBottomFront"
                ShowNotepadMessage(ViewportControl, NotepadID, "All")
            Case "CornerBottomRight"
                ' Resetting clipping is delegated to ResetClipping.
                ResetClipping()

            Case "CornerBottomLeft"
                bucketId = Engine3D.SelectedBucketId
                ' Unhides the bucket with key index 0 in every viewport that has clipping on, then
                ' refreshes that bucket and redraws.
                Dim bucketKey As Integer = BucketManager.GetBucketKey(0)
                If _viewportsConfiguration IsNot Nothing Then
                    For Each config As ViewportConfiguration In _viewportsConfiguration.Values
                        If config.ClippingPlanesOn AndAlso config.HiddenBuckets.Contains(bucketKey) Then
                            config.HiddenBuckets.Remove(bucketKey)
                        End If
                    Next
                End If
                BucketManager.RefreshBuckets(0)
                Engine3D.refresh()

            Case "CopyImage"
                ' Copies a snapshot of the current view to the clipboard as an image.
                Clipboard.SetImage(Engine3D.takeSnapShot())

            Case "SetCuttingPlane"
                StartTrigger(TriggerType.pickClippingPlaneStart, 0, Nothing, String.Empty)

            Case "SelectAllLayersInModel"
                BucketManager.SelectAllLayers()
                Engine3D.refresh()

            Case "Next"
                ' The previous cursor is restored in Finally, so the wait cursor goes away even if
                ' isolation throws.
                Dim previousCursor As Cursor = Cursor.Current
                Try
                    Cursor.Current = Cursors.WaitCursor
                    ' With no buckets loaded there is nothing to isolate, so a no-model message is
                    ' shown instead.
                    If BucketManager.HasBuckets Then
                        bucketId = Engine3D.SelectedBucketId
                        If BucketManager.TryGetBucket(bucketId, bucket) Then
                            bucket.IsolateSelected()
                        End If
                    Else
                        Messages.ShowInfo(My.Resources.NoModelCaption, My.Resources.NoModelText, Me.ParentForm)
                    End If
                Finally
                    Cursor.Current = previousCursor
                End Try
            Case "Previous"
                ' Selects everything in the selected bucket; the redraw happens only when the
                ' bucket is found.
                bucketId = Engine3D.SelectedBucketId
                If BucketManager.TryGetBucket(bucketId, bucket) Then
                    bucket.SelectAll()
                    Engine3D.refresh()
                End If
        End Select
    End Sub

End Class
End Namespace
