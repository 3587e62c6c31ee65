Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits System.Windows.Forms.UserControl
        Implements IWithRibbonTab
        Implements IWithModuleConfiguration

        Private pListOfZones As DataModelView.RowViewCollection        'list of zones in the project

        'zone manipulation tool
        Private bucketCollection As BucketManager              'collection of buckets
        Private selBucketID As Integer                          'ID of a buket selected in the combo box
        Private selZone As DataModelView.RowView                'selected zone in the combo box
        Private pSelectionList As Dictionary(Of String, ValueListItem)
        Private ignoreComboSelectionChange As Boolean

        ''' <summary>
        ''' Hides the expand button of the 3D panel.
        ''' </summary>
        Protected Sub HideExpandButton()
            _contextMenu.HideExpandButton()
        End Sub

        ''' <summary>
        ''' Shows the context menu.
        ''' </summary>
        Protected Overridable Sub showContextMenu()
            Dim location As Drawing.Point = Nothing
            Dim bucketID As Integer

            bucketID = m_viewControl.HoveredBucketID
            showBucketInfo(bucketID)

            location = Me.PointToClient(Cursor.Position)

            ' When the cursor is at least 90 px from both side edges the popup is centred on it;
            ' near the right edge it is aligned to the panel's right edge, and near the left edge
            ' it is pinned to 0. For example, with a panel 600 wide, a popup 180 wide and the
            ' cursor at X 300, X becomes 210.
            If location.X - 90 >= 0 Then
                If location.X + 90 <= Me.Size.Width Then
                    location.X = location.X - CInt(_contextMenu.Size.Width / 2)
                Else
                    location.X = Me.Size.Width - _contextMenu.Size.Width
                End If
            Else
                location.X = 0
            End If

            ' The popup is centred vertically when it fits, otherwise clamped to the top or
            ' bottom. For example, with a panel 400 high, a popup 100 high and the cursor at Y
            ' 380, 380 + 50 exceeds 400, so Y becomes 300.
            If location.Y - CInt(_contextMenu.Size.Height / 2) >= 0 Then
                If location.Y + CInt(_contextMenu.Size.Height / 2) <= Me.Size.Height Then
                    location.Y = location.Y - CInt(_contextMenu.Size.Height / 2)
                Else
                    location.Y = Me.Size.Height - _contextMenu.Size.Height
                End If
            Else
                location.Y = 0
            End If

            _contextMenu.Location = location
        End Sub

        Private Sub showBucketInfo(ByVal ID As Integer)
            Dim bucket As Bucket3D

            bucket = Nothing
            bucketCollection.TryGetBucket(ID, bucket)

            ' The popup is hidden both when no bucket is found for the ID and when the bucket has
            ' no objects.
            If bucket IsNot Nothing AndAlso bucket.HasObjects Then
                _contextMenu.Show()
                showBucketObjects(bucket)

                If bucket.IsZone Then
                    _contextMenu.Text = String.Format("", My.Resources.ZoneLabel, bucket.ZoneNumber)
                ElseIf bucket.IsLevel Then
                    _contextMenu.Text = String.Format("", My.Resources.LevelLabel, bucket.LevelNumber)
                Else
                    _contextMenu.BringToFront()
                    _contextMenu.Text = "Showing " & My.Resources.LevelLabel
                End If
            Else
                _contextMenu.Hide()
                _contextMenu.Text = "Showing " & My.Resources.LevelLabel
            End If
        End Sub

        ''' <summary>
        ''' Displays the selection info on status bar.
        ''' </summary>
        ''' <param name="value"></param>
        Protected Sub SetStatusbarSelectionInfo(value As String)
            _usb3DPalette.Panels("SelectedObjectInfo").Text = value
        End Sub





    End Class
End Namespace
