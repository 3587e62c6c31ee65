Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Insert
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries.dc
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinListView

' Members of palette3DBase.ActiveBucketIDs from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' This function calculates the positions of the titles for the viewport drop targets
        ''' </summary>
        ''' <remarks>This function should be called every time something happens that changes the size of this UserControl, otherwise the layout of this UserControl breaks.</remarks>
        Private Sub textLabelsForViewports_setBoundsAndPositions(itemHeight As Integer, itemWidth As Integer)
            setViewportLabelBound(_textLabelsForViewports0, 0, 0, 0,
                                  itemHeight / 2, _landingZoneUInormalColor)
            ' Labels 1 to 9 form a three-by-three grid in the lower half, each itemHeight/6 tall.
            ' Rows start at 3/6, 4/6 and 5/6 of itemHeight, and columns at 0, 1/3 and 2/3 of
            ' itemWidth. For example, itemHeight 600 and itemWidth 900 give rows at 300, 400 and
            ' 500 and columns at 0, 300 and 600. The two colours alternate like a checkerboard, so
            ' neighbouring cells differ.
            setViewportLabelBound(_textLabelsForViewports0, 1, 3 * (itemHeight / 6), 0 * itemWidth / 3, itemHeight / 6, _landingZoneUInormalColor)
            setViewportLabelBound(_textLabelsForViewports0, 2, 4 * (itemHeight / 6), 0 * itemWidth / 3, itemHeight / 6, _landingZoneUImouseMoveColor)
            setViewportLabelBound(_textLabelsForViewports0, 3, 5 * (itemHeight / 6), 0 * itemWidth / 3, itemHeight / 6, _landingZoneUInormalColor)
            setViewportLabelBound(_textLabelsForViewports0, 4, 3 * (itemHeight / 6), 1 * itemWidth / 3, itemHeight / 6, _landingZoneUImouseMoveColor)
            setViewportLabelBound(_textLabelsForViewports0, 5, 4 * (itemHeight / 6), 1 * itemWidth / 3, itemHeight / 6, _landingZoneUInormalColor)
            setViewportLabelBound(_textLabelsForViewports0, 6, 5 * (itemHeight / 6), 1 * itemWidth / 3, itemHeight / 6, _landingZoneUImouseMoveColor)
            setViewportLabelBound(_textLabelsForViewports0, 7, 3 * (itemHeight / 6), 2 * itemWidth / 3, itemHeight / 6, _landingZoneUInormalColor)
            setViewportLabelBound(_textLabelsForViewports0, 8, 4 * (itemHeight / 6), 2 * itemWidth / 3, itemHeight / 6, _landingZoneUImouseMoveColor)
            setViewportLabelBound(_textLabelsForViewports0, 9, 5 * (itemHeight / 6), 2 * itemWidth / 3, itemHeight / 6, _landingZoneUInormalColor)
        End Sub

        Private Function isLandingZoneActive(ByVal landingZoneID As Integer) As Boolean
            Dim landingzone As Bucket3D = Nothing
            ' An ID the manager does not know counts as an inactive landing zone.
            If Not _bucket3DmanagerAtTheMoment.TryGetBucket(landingZoneID, landingzone) Then
                Return False
            End If
            Return landingzone.allowsDrop
        End Function

        Friend Sub showLandingZonePreview()
            Dim previewLocation As New Point
            ' The offset is a fixed 78 pixels on both axes, and the preview's own Size is not read
            ' here. If the preview is resized, it will no longer be centred. CInt rounds a half to
            ' the nearest even number.
            previewLocation.X = CInt(Me.Size.Width / 2 - 78)
            previewLocation.Y = CInt(Me.Size.Height / 2 - 78)
            Me.LandingZonePreview.Location = previewLocation
            Me.LandingZonePreview.Show()
            Me.LandingZonePreview.BringToFront()
        End Sub

        Friend Sub hideLandingZonePreview()
            Me.LandingZonePreview.Hide()
        End Sub

        Private Sub checkIfMouseCursorIsOutsideTheControl()
            If Me.LandingZonePreview.Visible Then
                Dim mouseCursorLocation As Point = System.Windows.Forms.Cursor.Position
                ' Cursor.Position is in screen coordinates, so the preview location is converted
                ' too. Location is relative to the preview's parent, so converting through Me is
                ' correct only while the preview is a direct child of this control.
                Dim previewUpperLeftCorner As Point = Me.PointToScreen(Me.LandingZonePreview.Location)

                ' The comparisons are strict, so a cursor exactly on the preview's border still
                ' counts as inside and keeps it shown.
                If (mouseCursorLocation.X > previewUpperLeftCorner.X + Me.LandingZonePreview.Size.Width) _
                    Or (mouseCursorLocation.X < previewUpperLeftCorner.X) _
                        Or (mouseCursorLocation.Y > previewUpperLeftCorner.Y + Me.LandingZonePreview.Size.Height) _
                            Or (mouseCursorLocation.Y < previewUpperLeftCorner.Y) Then
                    hideLandingZonePreview()
                End If
            End If
        End Sub

        '''<summary>
        ''' This function looks into the GUI actor to figure out
        ''' how can the GUI places where color palettes can be dropped on the screen coexist with the
        ''' playback of the time dependent analysis data of the model by the actor selected by the user as
        ''' GUI actor. 
        ''' </summary>
        Private Sub setActionAfterPickingUpDataFromActors()
            ' When picking is not allowed, the stored pick style is left unchanged, and any later
            ' change is applied only on the next allowed call.
            If Not Me.ConfigurationObject.AllowsPicking Then
                Exit Sub
            End If

            Dim newPickDataStyle As Query.PickDataStyle
            ' The databank connection decides first. Without it the style is GUInonDispatch
            ' whether or not the actor is active.
            If GUIactorService.Current.GUIactor.isThereAdatabankConnection _
                AndAlso GUIactorService.Current.GUIactor.isTheActorActive Then
                newPickDataStyle = PickDataStyle.TimeGUIelement
            ElseIf GUIactorService.Current.GUIactor.isThereAdatabankConnection Then
                newPickDataStyle = PickDataStyle.Time
            Else
                newPickDataStyle = PickDataStyle.GUInonDispatch
            End If

            ' The actors are re-set only when the style actually changes and a row has already
            ' been picked. Otherwise the new style takes effect on the next pick.
            If newPickDataStyle <> _pickDataStyleAction Then
                _pickDataStyleAction = newPickDataStyle
                If _rowViewAtTheMomentOfPicking IsNot Nothing Then
                    SetAllactors(_rowViewAtTheMomentOfPicking, True, _activeIDsForBucketsAtTheMoment)
                End If
            End If
        End Sub

        Private Sub SetEverything()
            setPaletteVisibility()
        End Sub

        Private Sub updateBucketIndicators(bucket As Bucket3D)
            If bucket.IsHighlighted Then
                Me.BucketInfoPanel.ShowHighlight()
            Else
                Me.BucketInfoPanel.HideHighlight()
            End If

            If bucket.IsLocked Then
                Me.BucketInfoPanel.ShowLock()
            Else
                Me.BucketInfoPanel.HideLock()
            End If
        End Sub

        ''' <summary>
        ''' Sets the location and the text of the textlabel of a palette3D bucket or dropitem.
        ''' This function should be called every time something happens that changes the size of this UserControl, otherwise the layout of this UserControl breaks.
        ''' </summary>
        ''' <param name="dict">A dictionary containing UltraFormattedLinkLabels as values, and Integers as Keys, the Key can indicate either a BucketID of a dropitemID</param>
        ''' <param name="bucketIDordropitemID">The key of the ultraLabel within the dictionary that we want to adjust</param>
        ''' <param name="X">the location in pixels from the left side of the UserControl</param>
        ''' <param name="Y">the location in pixels from the top of the UserControl</param>
        ''' <param name="w">the width of the title frame in pixels</param>
        Private Sub setBucketLabelBound(dict As Dictionary(Of Integer, UltraFormattedLinkLabel),
                                        bucketIDordropitemID As Integer, X As Integer, Y As Integer,
                                        w As Integer, ByVal color As System.Drawing.Color)
            Dim aUltraTitle As Bucket3D = Nothing
            If _bucket3DmanagerAtTheMoment.TryGetBucket(bucketIDordropitemID, aUltraTitle) Then
                ' Only an empty bucket shows its title. A bucket that holds objects keeps the
                ' hidden state set by the caller.
                If aUltraTitle.NumberOfIncludedObjects = 0 Then
                    Dim P As New Point
                    P.X = X
                    P.Y = Y
                    dict(bucketIDordropitemID).Text = aUltraTitle.DragAndDropTitle  'It is an UltraFormattedLabel object, so it has a Text property.
                    dict(bucketIDordropitemID).Location = P                         'It is an UltraFormattedLabel object, so it is a Control , so it has a Location property.
                    'if the bucket currently does not contain any objects
                    'then the bucket displays its title, so we need to show this title
                    If isLandingZoneActive(bucketIDordropitemID) Then
                        dict(bucketIDordropitemID).Show()
                    Else
                        dict(bucketIDordropitemID).Hide()
                    End If

                    ' The title is raised so it is drawn above the drop-target controls it
                    ' overlaps.
                    dict(bucketIDordropitemID).BringToFront()

                End If
            End If
        End Sub

        ''' <summary>
        ''' This function places the titles of the three bucket drop targets when the palette has three viewports.
        ''' </summary>
        Private Sub textLabelsForBuckets_setBoundsAndPositionsForThreeViewports(itemWidth As Integer, itemHeight As Integer)
            ' Bucket 0 is centred in the left two thirds: its centre is at itemWidth/3 and
            ' itemHeight/2. For example, itemWidth 900 and a label width of 100 give X = 300 - 50
            ' = 250. The Double results are narrowed to Integer with banker's rounding.
            setBucketLabelBound(_textLabelsForBuckets0, 0,
                                2 * (itemWidth / 3) / 2 - _textLabelsForBuckets0(0).Width / 2,
                                itemHeight / 2 - _textLabelsForBuckets0(0).Height / 2,
                                itemWidth, _landingZoneUImouseMoveColor)
            ' Bucket 1 is centred in the top half of the right third. With itemWidth 900 its
            ' centre X is 600 + 150 = 750, at a quarter of the height.
            setBucketLabelBound(_textLabelsForBuckets0, 1,
                                2 * (itemWidth / 3) + itemWidth / 3 / 2 - _textLabelsForBuckets0(1).Width / 2,
                                itemHeight / 4 - _textLabelsForBuckets0(1).Height / 2,
                                itemWidth, _landingZoneUImouseMoveColor)
            ' Bucket 2 sits in the same column as bucket 1, centred at three quarters of the
            ' height.
            setBucketLabelBound(_textLabelsForBuckets0, 2,
                                2 * (itemWidth / 3) + itemWidth / 3 / 2 - _textLabelsForBuckets0(2).Width / 2,
                                3 * (itemHeight / 4) - _textLabelsForBuckets0(2).Height / 2,
                                itemWidth, _landingZoneUImouseMoveColor)
        End Sub

        ''' <summary>
        ''' This function calculates the positions of the titles for the drop targets of 3D buckets and 3D dropitems.
        ''' </summary>
        ''' <remarks>This function should be called every time something happens that changes the size of this UserControl, otherwise the layout of this UserControl breaks.</remarks>
        ''' <requirement>SBDEV-30</requirement>
        Private Sub textLabelsForBuckets_setBoundsAndPositions()
            Dim availableSizeForBuckets As Size = Me.Size
            ' The width comes from the full control size, but the height comes from
            ' AvailableHeight.
            Dim itemHeight = Me.AvailableHeight
            Dim itemWidth = availableSizeForBuckets.Width

            'Hide the titles of all buckets.
            For Each textlabel1 In _textLabelsForBuckets0.Values
                textlabel1.Hide()
            Next

            ' Only the three-viewport layout exists, so any other count leaves all bucket titles
            ' hidden.
            Select Case _numberOfViewports
                Case 3
                    textLabelsForBuckets_setBoundsAndPositionsForThreeViewports(itemWidth, itemHeight)
            End Select
        End Sub

        ''' <summary>
        ''' Hides the landing zone preview of this control.
        ''' </summary>
        Protected Sub setLandingZonePreviewOFF()
            Me.LandingZonePreview.Visible = False
        End Sub

End Class
End Namespace
