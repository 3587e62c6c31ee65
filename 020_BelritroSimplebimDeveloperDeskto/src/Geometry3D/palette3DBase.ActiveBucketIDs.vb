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

Namespace Geometry3D


    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

#Region "Private properties"
        ''' <summary>
        ''' Title labels for the bucket drop targets, keyed by an Integer ID. Reading an absent key
        ''' through the Dictionary indexer throws KeyNotFoundException.
        ''' </summary>
        Private _textLabelsForBuckets0 As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
        ''' <summary>
        ''' Has the same shape as the bucket labels, but holds the labels for the viewport drop
        ''' targets.
        ''' </summary>
        Private _textLabelsForViewports0 As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
        ''' <summary>
        ''' This field and the next two are reference fields, so each is Nothing until it is
        ''' assigned.
        ''' </summary>
        Private _activeIDsForBucketsAtTheMoment As RowViewCollection
        Private _bucket3DmanagerAtTheMoment As BucketManager
        Private _rowViewAtTheMomentOfPicking As RowView
        ''' <summary>
        ''' Holds the enum's zero value until it is first assigned.
        ''' </summary>
        Private _pickDataStyleAction As Query.PickDataStyle
        ''' <summary>
        ''' Color is a structure, so both colours start as Color.Empty until they are assigned.
        ''' </summary>
        Private _landingZoneUInormalColor As System.Drawing.Color
        Private _landingZoneUImouseMoveColor As System.Drawing.Color
#End Region

#Region "Private methods"



        Private Sub collectActiveIDsForBuckets(ByRef activeIDs As Query.Actor3DKeyCollection)
        End Sub

#End Region

#Region "Public functions"




#End Region

#Region "Public methods"





#End Region


#Region "Methods that represent the transition among the states of the GUI of this user control."


#End Region

#Region "Fundamental methods, each method affects every property of the user control."




#End Region

#Region "Protected methods"

        ''' <summary>
        ''' This function returns the actor keys carried by a DragDropWrapper, after registering
        ''' what kind of data source the dragged item represents.
        ''' </summary>
        ''' <param name="dragAndDropWrapper"></param>
        ''' <remarks></remarks>
        ''' <requirement>SBDEV-1450</requirement>
        Protected Function getActorKeysFromDragDrop(ByVal dragAndDropWrapper As DragDropWrapper) As ActorKeyValueCollection
            Dim activeIDsDroped As ActorKeyValueCollection = Nothing
            ' The checks run in order and the first match wins, so an item that answers to several
            ' kinds is registered as the earliest one.
            If dragAndDropWrapper IsNot Nothing Then
                ' A single key and a key collection both pass ActorKeyCollection, and only the
                ' content type tells setSourceOfData which kind it was.
                If dragAndDropWrapper.IsActorKey Then
                    Me.setSourceOfData(dragAndDropWrapper.ActorKeyCollection, DragDropContentType.SourceID)
                ElseIf dragAndDropWrapper.IsActorKeyCollection Then
                    Me.setSourceOfData(dragAndDropWrapper.ActorKeyCollection, DragDropContentType.SourceIDList)
                ElseIf dragAndDropWrapper.IsRow Then
                    ' Row, row list and table each pass their own object rather than the keys. A
                    ' row bucket matches its own branch but registers no source.
                    Me.setSourceOfData(dragAndDropWrapper.Row, DragDropContentType.Row)
                ElseIf dragAndDropWrapper.IsRowBucket Then
                ElseIf dragAndDropWrapper.IsRowCollection Then
                    Me.setSourceOfData(dragAndDropWrapper.RowCollection, DragDropContentType.RowList)
                ElseIf dragAndDropWrapper.IsTable Then
                    Me.setSourceOfData(dragAndDropWrapper.Table, DragDropContentType.Table)
                End If
                ' The result is ActorKeyCollection in every case, including a row bucket or a
                ' wrapper that matches no kind. Registering the source does not change what is
                ' returned.
                activeIDsDroped = dragAndDropWrapper.ActorKeyCollection
            Else
                ' Callers receive Nothing when nothing was dragged and must check for it.
                activeIDsDroped = Nothing
            End If
            Return activeIDsDroped
        End Function




#End Region

    End Class

End Namespace
