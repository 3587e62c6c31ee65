' Pushes the clipping planes of the bucket viewport configurations into the 3D engine, letting the
' configuration under key 0 decide whether clipping is on, then marks each configuration as
' loaded.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Geometry3D

Partial Public MustInherit Class palette3DBase
    Inherits UserControl

    Private _bucketMngr As BucketManager

    ''' <summary>
    ''' Bucket map; the entry under key 0 holds the ClippingPlanesOn flag used for every bucket.
    ''' </summary>
    Private _buckets As Dictionary(Of Integer, ViewportConfiguration)

#Region "Properties"

    ''' <summary>
    ''' Applies the clipping planes of the viewport configurations of the buckets to the engine.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LoadClippingPlanesFromViewportConfigurationFromButtonClick()

        Dim enableClippingPlanes As Boolean

        If _buckets Is Nothing Then
            Exit Sub
        End If

        enableClippingPlanes = False
        Dim viewportcfgAllSite As ViewportConfiguration = Nothing

        ' Without key 0, clipping stays off, e.g. buckets {1, 2} are applied with
        ' enableClippingPlanes False.
        If _buckets.TryGetValue(0, viewportcfgAllSite) Then
            enableClippingPlanes = viewportcfgAllSite.ClippingPlanesOn
        End If

        If _buckets Is Nothing OrElse _buckets.Count <= 0 Then
            Exit Sub
        End If

        bucketManager.SetViewportConfigurationsForClippingPlanes(Engine3D, _buckets, enableClippingPlanes)

        ' Marked only after the engine call returns, so a throwing call leaves every configuration
        ' unmarked.
        For Each viewportConfiguration As ViewportConfiguration In _buckets.Values
            viewportConfiguration.ClippingPlanesLoaded = True
        Next

    End Sub

#End Region

#Region "Methods"

    Private Sub LoadBIMFilterFromViewportConfiguration()

    End Sub




#End Region

End Class
End Namespace
