Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Matrix
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView.MappingManager
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Name of the special bucket.
    ''' </summary>
    Private _specialBucketName As String



    ''' <summary>
    ''' Labels for each viewports - right.
    ''' </summary>
    Private _labelsRight As Dictionary(Of Integer, UltraFormattedLinkLabel)

    ''' <summary>
    ''' Current selection.
    ''' </summary>
    Private _selection As RowViewCollection

    ''' <summary>
    ''' Default mapping ID
    ''' </summary>
    Private _mappingID As IdentityBase

    ''' <summary>
    ''' Number of buckets.
    ''' </summary>
    Private _numOfBuckets As Integer

    ''' <summary>
    ''' Current view
    ''' </summary>
    Private _currentView As RowView


    ''' <summary>
    ''' Scaling factor - from model space to screen display.
    ''' </summary>
    Private _screenScale As Double




End Class
End Namespace
