' Finds which viewport lies under a screen point, switches the palette to a new viewport count,
' builds buckets and sizes a status bar panel. GetViewportIndexAt converts the point to client
' coordinates and passes it to a hit-test function chosen by _numberOfViewports. expandButtonClick
' finds the bucket of the engine's current viewport. It then stores the new count through
' ResetNumberOfBuckets, activates that bucket's group and reconfigures the engine. After
' rebuilding titles and labels as the flags ask, it refreshes the bucket manager.
' _numberOfViewports is the shared state that both the hit test and the reconfiguration depend on.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinStatusBar

' Members of palette3DBase.ViewportIndex from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Returns the index of the viewport at the given screen position.
        ''' </summary>
        Friend Function GetViewportIndexAt(ByVal screenX As Integer,
                                           ByVal screenY As Integer) As Integer

            Dim index As Integer
            Dim screenPoint As Point
            Dim clientPoint As Point
            Dim numberOfViewports As Integer

            screenPoint = New Point(screenX, screenY)

            ' PointToClient turns the screen position into coordinates relative to this control,
            ' which is the same frame as the ClientSize passed to each hit-test function.
            clientPoint = Me.PointToClient(screenPoint)

            numberOfViewports = _numberOfViewports

            Select Case numberOfViewports

                Case 1

                    ' With one viewport there is nothing to hit-test, so the position is not
                    ' passed on.
                    index = Me.GetViewportIndex1()

                Case 2

                    index = Me.GetViewportIndex2(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 3

                    index = Me.GetViewportIndex3(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 4

                    index = Me.GetViewportIndex4(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 5

                    index = Me.GetViewportIndex5(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 6

                    index = Me.GetViewportIndex6(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 7

                    index = Me.GetViewportIndex7(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 8

                    index = Me.GetViewportIndex8(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 9

                    index = Me.GetViewportIndex9(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

                Case 10

                    index = Me.GetViewportIndex10(clientPoint.X, clientPoint.Y, Me.ClientSize.Width, Me.ClientSize.Height)

            End Select

            ' A viewport count outside 1 to 10 matches no case, and index keeps its default of 0.
            Return index

        End Function

        ''' <summary>
        ''' Expand-Button has been clicked.
        ''' </summary>
        ''' <param name="numberOfViewports">The number of viewports to be expanded.</param>
        Protected Overridable Sub expandButtonClick(ByVal numberOfViewports As Integer)

            Dim numberOf As Integer
            Dim bucket As Bucket3D

            bucket = Nothing

            ' The engine's current viewport decides which bucket's group becomes active after the
            ' layout change.
            numberOf = Me.Engine3D.getCurrentViewport()

            If Me.IsOneViewportVisible() Then

                _bucketManager.TryGetBucket(numberOf, bucket)

            End If

            ' Nothing changes when no bucket exists for the current viewport.
            If _bucketManager.TryGetBucket(numberOf, bucket) Then

                ' The new count is stored and given to the bucket manager before the engine is
                ' reconfigured and before the Refresh call below.
                Me.ResetNumberOfBuckets(numberOfViewports)

                _bucketManager.SetActiveGroup(bucket.GroupIndex)

                Me.Engine3D.ChangeViewportConfiguration(numberOfViewports)

                If _showTitles Then

                    Me.CreateTitleColumns()

                End If

                If _showDragAndDropTitles Then

                    Me.CreateDragAndDropTitleColumns()

                End If

                If _showLabels Then

                    Me.RefreshBucketLabels()

                End If

                ' Refresh runs last, after titles and labels have been rebuilt for the new layout.
                _bucketManager.Refresh(_bucketType,
                                       _showTitles,
                                       _showLabels,
                                       Me.Engine3D,
                                       _bucketTitleColumnLabels,
                                       _bucketLabelColumnLabels,
                                       _defaultBucketName,
                                       _defaultOthersName,
                                       True)

            End If

        End Sub

        Private Sub Engine3D_ModelViewChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            ' When Engine3D is Nothing the change is ignored, because the model view is read from
            ' the engine.
            If Engine3D IsNot Nothing Then

                ModelViewChanged(Me.Engine3D.ModelView)

            End If

        End Sub

        Private Sub ResetNumberOfBuckets(ByVal aNumberOfViewports As Integer)

            ' Keeps _numberOfViewports and the bucket manager's count the same; GetViewportIndexAt
            ' chooses its hit test by this field.
            _numberOfViewports = aNumberOfViewports

            Me._bucketManager.SetNumberOfBuckets(_numberOfViewports)

        End Sub

        ''' <summary>
        ''' Adjusts the width of the status bar panel to the widest text of the data source rows.
        ''' </summary>
        Private Sub AdjustStatusBarPanelWidth()

            Dim row As UltraDataRow
            Dim maxWidth As Integer
            Dim marginInPixels As Integer
            Dim headerTexts As List(Of String)

            row = Nothing

            ' A fixed margin is added to the widest text; for example, text 180 pixels wide gives
            ' a panel and combo editor 280 wide.
            marginInPixels = 100

            ' get max width of the texts of all rows
            headerTexts = New List(Of String)

            For Each row In Me.ModelViewDataSource.Rows

                headerTexts.Add(CStr(row.GetCellValue("")))

            Next

            maxWidth = Helpers.GetMaxTextWidth(headerTexts, 200, 0, Me.ModelViewComboEditor.CreateGraphics(), Me.ModelViewComboEditor.Font.FontFamily.Name, Me.ModelViewComboEditor.Font.Size, Me.ModelViewComboEditor.Font.Style)

            ' Fixed sizing stops the status bar from resizing the panel, so the width set next
            ' holds.
            Me.UltraStatusBar.Panels(PaletteStatusBar.ModelViewPanelKey).SizingMode = PanelSizingMode.Fixed
            Me.UltraStatusBar.Panels(PaletteStatusBar.ModelViewPanelKey).Width = maxWidth + marginInPixels
            ' The combo editor is made exactly as wide as the panel.
            Me.ModelViewComboEditor.Width = Me.UltraStatusBar.Panels(PaletteStatusBar.ModelViewPanelKey).Width

        End Sub

        Private Function GetBucket(ByVal idxGroup As Integer,
                                   ByVal showGraphics As Boolean) As Bucket3D

            Dim bucket3D As Bucket3D

            ' Each call creates a new Bucket3D for the group from the current model view and
            ' engine.
            bucket3D = New Bucket3D(Me.ModelView(), Me.Engine3D, idxGroup)

            ' Colors and transparencies are read from the model view only when graphics are shown.
            If showGraphics Then

                Me.GetColorsAndTransparencysFromModelViewForBucket(bucket3D)

            End If

            ' The others configuration is applied only when _identityOthersBucket is set.
            If Me._identityOthersBucket IsNot Nothing Then

                bucket3D.ConfigureOthers(Me._identityOthersBucket)

            End If

            Return bucket3D

        End Function

End Class
End Namespace
