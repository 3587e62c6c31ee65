' Turns a drag-and-drop onto the 3D palette into a selection or isolation change. The dropped data
' is unwrapped into actor keys, and the bucket for the engine's current viewport is updated
' according to the requested visualization type. If that viewport has no bucket, nothing happens.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core

Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.FormattedLinkLabel

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab
    Implements IWithModuleConfiguration


#Region "Properties"
#Region "Parameters"



#End Region


#Region "Internal objects"
    Private _specialBucketTitle As String

    Private _titleLabels As Dictionary(Of Integer, UltraFormattedLinkLabel)

    Private _subTitleLabels As Dictionary(Of Integer, UltraFormattedLinkLabel)

    ''' <summary>bucket manager</summary>
    Private _viewportBucketManager As BucketManager

    Private _dragSourceID As Integer
#End Region


#End Region

#Region "Procedures"


    ''' <summary>
    ''' Needs a bucket registered under the current viewport index, and returns quietly otherwise.
    ''' Visualization values not listed in the Select Case leave the bucket unchanged.
    ''' </summary>
    Friend Sub ApplyDropVisualization(ByVal visualization As VisualizationType, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim keys As ActorKeyValueCollection
        Dim dr As DragDropWrapper
        Dim index As Integer
        Dim bucket As Bucket3D
        Dim selectedVisualization As VisualizationType

        keys = New ActorKeyValueCollection()
        bucket = Nothing
        index = Engine3D.getCurrentViewport()
        If Not bucketManager.TryGetBucket(index, bucket) Then
            Return
        End If

        ' The raw drag data is first wrapped by the single-model player, and the actor keys are
        ' then read from that wrapper rather than from e.Data directly.
        dr = Players.SingleModelPlayer.GetDragDropWrapper(e.Data)
        keys = getActorKeysFromDragDrop(dr)
        selectedVisualization = visualization

        Select Case selectedVisualization
            ' Both isolation cases clear the bucket's selection with the same arguments before
            ' changing the filter, while the selection cases leave the filter alone.
            Case VisualizationType.removeFromIsolation
                bucket.ClearSelection(True, True)
                bucket.RemoveFromFilterList(keys, True)
            Case VisualizationType.removeFromSelection
                bucket.RemoveFromSelectionList(keys, True)
            Case VisualizationType.setSelection
                bucket.setSelection(keys)
            Case VisualizationType.setIsolation
                bucket.ClearSelection(True, True)
                bucket.setFilter(keys)
            Case VisualizationType.addToSelection
                bucket.AddToSelection(keys, True)
            Case VisualizationType.addToIsolation
                bucket.AddtoFilter(keys, True)
        End Select
    End Sub

#End Region

End Class
End Namespace
