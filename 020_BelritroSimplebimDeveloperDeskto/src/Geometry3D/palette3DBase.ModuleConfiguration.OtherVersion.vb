' Builds the 3D palette's module configuration layout and decides whether a given configuration
' belongs to the palette. IWithModuleConfiguration_ModuleConfiguration lists titled key/label
' entries whose keys are the configuration object's property names.
' IWithModuleConfiguration_IsConfigurationValid accepts a configuration by those same names and by
' two title strings.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.ModuleConfiguration from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Configuration objects of the pipe, beam and insulation types accept any configuration
        ''' without looking at its items. Otherwise the result is True as soon as any one item
        ''' carries a listed name, so a configuration whose first item is unknown but whose second
        ''' is PointDiameter is valid.
        ''' </summary>
        Private Function IWithModuleConfiguration_IsConfigurationValid(configuration As ModuleConfiguration) As Boolean

            '' sort out the configurations of derived modules
            If TypeOf Me.ConfigurationObject Is configPalette3DPipe Then
                Return True
            ElseIf TypeOf Me.ConfigurationObject Is configPalette3DBeam Then
                Return True
            ElseIf TypeOf Me.ConfigurationObject Is configPalette3DInsulation Then
                Return True
            End If

            '' sort out the configuration of generic palette
            For Each configitem In configuration
                ' Items are matched by Name. Every case returns True, so the order of the cases
                ' does not change the result.
                Select Case configitem.Name
                    Case NameOf(ConfigurationObject.PointAddMode)
                        Return True
                    Case NameOf(ConfigurationObject.CheckPosition)
                        Return True
                    Case NameOf(ConfigurationObject.PointUniversalPrismName)
                        Return True
                    Case NameOf(ConfigurationObject.PointDiameter)
                        Return True
                    Case NameOf(ConfigurationObject.PrismName)
                        Return True

                    Case NameOf(ConfigurationObject.MaxViewSizeLimit)
                        Return True
                    Case NameOf(ConfigurationObject.ViewType)
                        Return True

                    Case NameOf(ConfigurationObject.ShowEditGridRibbon)
                        Return True
                    Case NameOf(ConfigurationObject.OpenOnborderingState)
                        Return True

                    Case DesktopResources.Design
                        Return True
                    Case DesktopResources.SettingsNeededForCorrectFunctioning
                        Return True
                End Select
            Next

            ' This is reached only when no item name matched, which includes an empty
            ' configuration.
            Return False
        End Function

        ''' <summary>
        ''' The Add and AddTitle calls run in sequence, so entries appear in the order of these
        ''' lines: a common-properties title first, then two more titles.
        ''' </summary>
        Private Function IWithModuleConfiguration_ModuleConfiguration() As ModuleConfiguration

            Dim config As New ModuleConfiguration
            config.AddTitle(DesktopResources.CommonProperties)
            config.Add(NameOf(ConfigurationObject.PointAddMode), DesktopResources.PointAddMode)
            config.Add(NameOf(ConfigurationObject.CheckPosition), DesktopResources.SnapToBorders)
            config.Add(NameOf(ConfigurationObject.PointUniversalPrismName), DesktopResources.PointAddMode)
            config.Add(NameOf(ConfigurationObject.PointDiameter), DesktopResources.PointDiameterValue)
            config.Add(NameOf(ConfigurationObject.PrismName), DesktopResources.PrismName)
            config.Add("", DesktopResources.PointAddMode)
            config.Add("", "")
            config.Add(NameOf(ConfigurationObject.ShowEditGridRibbon), DesktopResources.ShowEditRibbon)
            config.Add(NameOf(ConfigurationObject.OpenOnborderingState), DesktopResources.OpenOnborderingState)
            config.Add("", DesktopResources.PointAddMode)

            ' These titles use the same resource strings that the validity check matches as item
            ' names.
            config.AddTitle(DesktopResources.Design)

            config.AddTitle(DesktopResources.SettingsNeededForCorrectFunctioning)
            config.Add("", DesktopResources.ShowEditRibbon)
            config.Add("", "")

            Return config
        End Function

End Class
End Namespace
