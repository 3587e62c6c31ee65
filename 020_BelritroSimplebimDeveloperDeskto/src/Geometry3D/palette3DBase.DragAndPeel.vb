Imports System.Linq.Expressions

Imports Belritro.Simplebim.Developer.Core

Imports Belritro.Simplebim.Developer.Core.DataCube.BaseTypes
Imports Belritro.Simplebim.Developer.Core.DataCube.Classes
Imports Belritro.Simplebim.Developer.Desktop.MVVMObjects
Imports Belritro.Simplebim.Developer.Desktop.Players

Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.FormattedLinkLabel


Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

#Region " Root Object "

    ''' <summary>
    ''' Set to True in updatePlayerSelection just before the player receives a selection taken from
    ''' the 3D view; nothing here sets it back to False.
    ''' </summary>
    Private _selectionSetFrom3D As Boolean
    ''' <summary>
    ''' handlePeeling compares each landing event's SourceGuid with this, so only the drag started
    ''' here peels.
    ''' </summary>
    Private _dragWrapperGuid As Guid
    ''' <summary>
    ''' Holds the dragged bucket's selected and highlighted actor keys, each once, and is passed to
    ''' SetPeeledRows after the drop.
    ''' </summary>
    Private _keysToPeel As ActorKeyValueCollection
    ''' <summary>
    ''' True only while a drag flagged "Peel" is in DoDragDrop; reset after every drag.
    ''' </summary>
    Private _isPeelDrag As Boolean
    Private asCLF8dnPA As RowView
    ''' <summary>
    ''' Dropped as Copy in Tooltip mode, and only when the pointed bucket has highlighted objects.
    ''' </summary>
    Private _tooltipDragText As String

#End Region

#Region " Selection "


#End Region


#Region " Objects "

    ''' <summary>
    ''' When False, updatePlayerSelection returns early, so the player keeps its selection.
    ''' </summary>
    Friend Overloads Property Speak As Boolean
        Get
            Return _speak
        End Get
        Set(ByVal value As Boolean)
            Dim config As ModuleConfiguration = Me.Configuration

            ' The setter only updates a "PeelBy" entry that already exists; it never adds one.
            If config.Contains("PeelBy") Then
                If value Then
                    config.Remove("PeelBy") : config.Add("PeelBy", "Enabled")
                Else
                    config.Remove("PeelBy") : config.Add("PeelBy", "Disabled")
                End If
            End If

            Me._speak = value
        End Set
    End Property

#End Region

#Region " Drag from 3D "


#End Region

#Region "Focus Peeling"

#Region " Handling Peeling "



#End Region

#End Region


End Class
End Namespace
