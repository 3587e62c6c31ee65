' Pushes appearance, button and title state between the bucket manager, the 3D engine and the
' ribbon. SetColorAll collects the selected rows of each viewport's bucket, groups them by
' resolved appearance and runs one appearance command per group inside a single command group. The
' two refresh methods set the previous button from the bucket manager, update and refresh it
' against Engine3D with the shared title and label dictionaries, and redraw the engine last.
' fillRowViews adds the 3D actors of a row's model row to one viewport.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Geometry
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.SceneRefresh from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        Private Sub SetColorAll()

            Dim activeBucket As Bucket3D = Nothing
            Dim rowViewCollection As RowViewCollection = Nothing
            Dim activeBucketRowViewCollections As RowViewCollection = Nothing

            Dim rowViewCollectionsByAppearance As Dictionary(Of Appearance3DInfo, RowViewCollection) = Nothing
            Dim appearanceCollection As RowViewCollection = Nothing

            activeBucketRowViewCollections = New RowViewCollection

            ' A viewport with no bucket, or whose bucket has no selected mother rows, is skipped
            ' rather than ending the whole pass.
            For iViewport As Integer = 0 To _numberOfViewports - 1

                If Not _bucketManager.TryGetBucket(iViewport, activeBucket) Then

                    Continue For
                End If

                If Not activeBucket.TryGetMotherRowsForSelected(rowViewCollection) Then

                    Continue For
                End If

                activeBucketRowViewCollections.Add(rowViewCollection)
            Next

            ' When no viewport has a selection, no command group is opened.
            If activeBucketRowViewCollections.Count <= 0 Then

                Return
            End If

            rowViewCollectionsByAppearance = New Dictionary(Of Appearance3DInfo, RowViewCollection)

            For Each rowView As RowView In activeBucketRowViewCollections

                ' A new default info is built for each row and handed to ResolveInfo when the row
                ' has its own appearance; that instance then serves as the row's grouping key.
                Dim defaultAppearanceInfo As New Appearance3DInfo(_defaultAppearanceColor, _transparency, New ColorOrFactor(_defaultAppearanceColor), New ColorOrFactor(_defaultAppearanceColor), Nothing, Nothing, New ColorOrFactor(_defaultAppearanceColor), Nothing, Nothing)

                If rowView.HasAppearance Then

                    DirectCast(rowView.Appearance, Appearance3D).ResolveInfo(defaultAppearanceInfo)
                End If

                ' Rows share a collection only when their Appearance3DInfo keys are equal by that
                ' type's Equals and GetHashCode; for example, three rows that resolve to two
                ' distinct appearances give two collections and two commands.
                If Not rowViewCollectionsByAppearance.TryGetValue(defaultAppearanceInfo, appearanceCollection) Then

                    appearanceCollection = New RowViewCollection
                    rowViewCollectionsByAppearance.Add(defaultAppearanceInfo, appearanceCollection)
                End If

                appearanceCollection.Add(rowView)

            Next

            ' CommandGroup and CommandGroupEnd bracket every SetRowViewAppearance execution, so
            ' the two calls must stay paired around the loop.
            CommandManager.Instance.CommandGroup()

            For Each rowViewCollectionByAppearance As KeyValuePair(Of Appearance3DInfo, RowViewCollection) In rowViewCollectionsByAppearance

                Dim setRowViewsAppearanceCommand As New SetRowViewAppearance(rowViewCollectionByAppearance.Value, rowViewCollectionByAppearance.Key)
                CommandManager.Instance.Execute(Me.ModelView, setRowViewsAppearanceCommand)
            Next

            CommandManager.Instance.CommandGroupEnd()

        End Sub

        Private Sub enableNextButton(ByVal a As Boolean)
            SetNextButtonEnabled(a)
        End Sub

        Private Sub enableToolButtons(ByVal a As Boolean)
            SetToolButtonsEnabled(a)
        End Sub

        Private Sub enableDragAndDrop(ByVal a As Boolean)
            ConfigurationObject.DragAndDropEnabled = a
        End Sub

        Private Sub EnableRibbonTools()

            ' Returns silently when the previous tool has not been created.
            If _toolPreviousButton Is Nothing Then

                Return
            End If

            ' The previous tool stays enabled unless the ribbon's selected tab is actually
            ' selected and carries one particular key; only that combination disables it.
            If Not Me.TabContext.Ribbon.SelectedTab.IsSelected Then

                _toolPreviousButton.Enabled = True
                Return
            End If

            If Not String.Equals(Me.TabContext.Ribbon.SelectedTab.Key, "<unreadable>") Then

                _toolPreviousButton.Enabled = True
                Return
            End If

            _toolPreviousButton.Enabled = False

        End Sub

        Private Sub RefreshLabelAndTitle()

            ' The previous button follows HasPrevious here, while RefreshPanelTitle uses
            ' HasHistory.
            If _bucketManager.HasPrevious Then

                enablePreviousButton(True)
            Else

                enablePreviousButton(False)
            End If

            ' Update with the engine runs before refreshTitles and Refresh, and Engine3D.refresh
            ' comes last so that the redraw reflects the titles, labels and optional panels
            ' rebuilt above.
            _bucketManager.Update(Me.Engine3D)
            refreshTitles()
            _bucketManager.Refresh(_bucketType, _showTitles, _showLabels, Me.Engine3D, _titlesByViewport, _labelsByViewport, _defaultBucketName, _moduleInstanceID, False)

            If _showTitles Then

                RefreshTitlePanels()
            End If

            If _showLabels Then

                RefreshLabelPanels()
            End If

            If _showDragAndDropTitles Then

                RefreshDragAndDropTitles()
            End If

            Me.Engine3D.refresh()

        End Sub

        Private Sub RefreshPanelTitle()

            If _bucketManager.HasHistory Then

                enablePreviousButton(True)
            Else

                enablePreviousButton(False)
            End If

            ' Same sequence as RefreshLabelAndTitle, without the title, label and drag-and-drop
            ' panel refreshes.
            _bucketManager.Update(Me.Engine3D)
            refreshTitles()
            _bucketManager.Refresh(_bucketType, _showTitles, _showLabels, Me.Engine3D, _titlesByViewport, _labelsByViewport, _defaultBucketName, _moduleInstanceID, False)
            Me.Engine3D.refresh()

        End Sub

        Private Function fillRowViews(ByVal iViewport As Integer, ByVal motherRowView As RowView) As Boolean

            Dim actors As List(Of ActorBase)

            actors = New List(Of ActorBase)

            ' TryGetActors fills the list for the mother row's model row; when it fails, nothing
            ' is added to the engine.
            If Not TryGetActors(motherRowView.ModelRow, Me.ModelView.Model, actors) Then

                Return False
            End If

            For Each actor As ActorBase In actors

                ' CType throws InvalidCastException for an actor that is not an Actor3D, which
                ' ends the loop part way with the earlier actors already added.
                Dim actor3D As Actor3D = CType(actor, Actor3D)

                Me.Engine3D.AddObject(iViewport, actor3D.AssociatedRowManager.Value)
            Next

            Return False
        End Function

End Class
End Namespace
