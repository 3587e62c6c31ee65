' Reacts to configuration changes of the palette by pushing each changed setting into the parts
' that show it. ConfigurationObject_ConfigurationChanged switches on the name of the changed
' property and hands each known name to the holder, to applySearchTitles, or to the data provider
' and buckets view. _configuration_ConfigurationChanged instead reapplies the whole configuration
' on any change, whatever property changed.
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Windows.DC

' Members of palette3DBase.Constructor from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Property names not listed are ignored. The classification-title setting is applied only
        ''' when the model is ready and both the data provider and the buckets view exist, so a
        ''' change made before then is not picked up by this handler.
        ''' </summary>
        Private Sub ConfigurationObject_ConfigurationChanged(sender As Core.Libraries.DC.configBase, e As ConfigurationChangedEventArgs)
            Select Case CStr(e.Property)
                Case "showSearchTitles"
                    Me.applySearchTitles()
                Case "uniqueBuckets"
                    If Not Me.Holder Is Nothing Then Me.Holder.UniqueBuckets = Me.ConfigurationObject.UniqueBuckets
                Case "showClassificationAsTitle"
                    If Me.ModelReady Then
                        If Not Me.DataProvider Is Nothing Then
                            If Not Me.BucketsView Is Nothing Then
                                Me.DataProvider.ShowClassificationNameAsTitle = Me.ConfigurationObject.ShowClassificationAsTitle
                                Me.BucketsView.ShowClassificationNameAsTitle = Me.ConfigurationObject.ShowClassificationAsTitle
                                ' Refresh comes after both the provider and the view hold the new
                                ' flag, so the redraw uses the new title mode.
                                Me.BucketsView.Refresh()
                            End If
                        End If
                    End If
            End Select
        End Sub

        Private Sub applySearchTitles()
            ' The panel is found by the key "showSearchTitles". Its height follows the header
            ' controller only when that controller exists; otherwise the panel keeps its previous
            ' height.
            If Me.ConfigurationObject.ShowSearchTitles Then
                Me.Holder.Panels("showSearchTitles").Visible = True
                If Not Me.BucketHeadersController Is Nothing Then
                    Me.BucketHeadersController.ShowTitles = Me.ConfigurationObject.ShowTitles
                    Me.Holder.Panels("showSearchTitles").Height = Me.BucketHeadersController.Height
                End If
            Else
                Me.Holder.Panels("showSearchTitles").Visible = False
            End If
        End Sub

        Private Sub _configuration_ConfigurationChanged(
            ByVal sender As configPalette3DBase,
            ByVal e As System.EventArgs)
            applyConfiguration()
        End Sub

End Class
End Namespace
