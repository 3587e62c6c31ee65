Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinEditors
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

        ''' <summary>
        ''' Caption links keyed by viewport index. ResizeLinkLabels brings every entry to the front
        ''' before placing it.
        ''' </summary>
        Private m_LinksCollection As Dictionary(Of Integer, UltraFormattedLinkLabel)
        ''' <summary>
        ''' Supplies buckets by viewport index, checks culling values, and finds the special bucket
        ''' that receives a cleared bucket's objects.
        ''' </summary>
        Private m_linkBucketManager As BucketManager
        ''' <summary>
        ''' TryGetCullingValue sets this to -1 when the entry is cancelled or blank.
        ''' </summary>
        Private m_almostDefaultSelectedIndex As Integer
        Private _defaultForeColor As Color
        ''' <summary>
        ''' Only CADFASTER's three-viewport layout colours its third caption with this.
        ''' </summary>
        Private _defaultBackColor As Color










    End Class

End Namespace
