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
        ''' Displays the selection info on status bar.
        ''' </summary>
        ''' <param name="value"></param>
        Protected Sub SetStatusbarSelectionInfo(value As String)
            _usb3DPalette.Panels("SelectedObjectInfo").Text = value
        End Sub





    End Class
End Namespace
