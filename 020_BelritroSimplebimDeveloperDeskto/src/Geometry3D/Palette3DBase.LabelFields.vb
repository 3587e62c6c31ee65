Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Infragistics.Win.FormattedLinkLabel

Namespace Geometry3D


Partial Public MustInherit Class palette3DBase
    Inherits UserControl








    ' Labels of the view ports.
    Private _labels As Dictionary(Of Integer, UltraFormattedLinkLabel)
    ' Here we manage all the bucketing for a product.
    ''' <summary>
    ''' When True, actor keys come straight from each row's reference geometry. Otherwise the model
    ''' view resolves them.
    ''' </summary>
    Private _bucketAsset As Boolean









End Class

End Namespace
