' Moves viewport configurations between this palette and the model view through
' _dataCubeKeyBucketManager. SaveViewportConfiguration creates _viewportsConfiguration when
' needed, lets the manager write the configurations, and, when the manager reports success, stores
' the current ClippingPlanes on each one. LoadSavedViewportConfigurationFromModelViewRefresh
' empties the configuration at key 0, switches the ribbon toggles to the saved view when any
' configuration has visible objects, and returns whether the manager reports a configuration as
' loaded.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core

' Members of palette3DBase.TitlesAndSettings from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    Protected Sub SaveViewportConfiguration()
        If _viewportsConfiguration Is Nothing Then
            _viewportsConfiguration = New Dictionary(Of Integer, ViewportConfiguration)
        End If
        'First the clipping plane property has to be initialized
        'Then it is distributed to each viewport configuration
        If _dataCubeKeyBucketManager.UpdateViewportConfigurationsInModelView(ClippingPlanes, _viewportsConfiguration) Then
            For Each Viewportconfiguration In _viewportsConfiguration.Values
                Viewportconfiguration.ClippingPlanesOn = ClippingPlanes
            Next
        End If

        ' Empty runs whether or not the update succeeded, so the manager holds nothing after a
        ' save.
        _dataCubeKeyBucketManager.Empty()
    End Sub

    Protected Function LoadSavedViewportConfigurationFromModelViewRefresh() As Boolean
        Dim result As Boolean
        Dim viewPortconfiguration As ViewportConfiguration
        Dim foundSavedConfiguration As Boolean
        Dim savedConfigurationLoaded As Boolean
        If _viewportsConfiguration IsNot Nothing Then
            viewPortconfiguration = Nothing
            ' Only key 0 is emptied before the visible-object scan below; the other keys keep
            ' their contents.
            If _viewportsConfiguration.TryGetValue(0, viewPortconfiguration) Then
                viewPortconfiguration.Empty()
            End If

            If _viewportsConfiguration IsNot Nothing Then
                If _viewportsConfiguration.Count > 0 Then
                    foundSavedConfiguration = False
                    For Each viewportConfigurationObject As ViewportConfiguration In _viewportsConfiguration.Values
                        If viewportConfigurationObject.HasVisibleObjects Then
                            foundSavedConfiguration = True
                            Exit For
                        End If
                    Next
                    'This ensures that an actual, previously saved configuration with visible objects is available.
                    If foundSavedConfiguration Then
                        _savedConfigurationFromModel = True
                        SavedViewToggle.Checked = True
                        _savedConfigurationFromModel = False
                        SaveControl.SetClippingPlanes(0)
                        If Not VisibleObjectsToggle.Checked Then
                            VisibleObjectsToggle.Checked = True
                        End If
                    End If
                    ' The manager gets the result of the scan and reports through
                    ' savedConfigurationLoaded whether it loaded one, which becomes the return
                    ' value.
                    savedConfigurationLoaded = False
                    _dataCubeKeyBucketManager.SetViewportConfigurations(SaveControl, _viewportsConfiguration, foundSavedConfiguration, savedConfigurationLoaded)
                    result = savedConfigurationLoaded
                End If
            End If

        End If
        ' result stays False when no configurations exist, because the manager is then never
        ' asked.
        Return result
    End Function

End Class
End Namespace
