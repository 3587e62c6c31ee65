' Builds the "3D" ribbon tab for this palette. It settles a module configuration from the
' control's own configuration and the GetConfig defaults, then applies it to the shared
' ConfigurationObject. The TabGroup setting chooses condition mode, and then each ribbon group is
' added to the tab.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl
    Implements IWithRibbonTab, IWithModuleConfiguration

    Public Function GetRibbonTab() As Ribbon.RibbonTab Implements IWithRibbonTab.GetRibbonTab
        Dim RibbonTabX As RibbonTab
        Dim moduleConfiguration As ModuleConfiguration
        Dim moduleConfigurationX As ModuleConfiguration
        Dim tabGroupName As String

        ' ModelReady is cleared on every call, including the early return for an invalid
        ' configuration.
        ModelReady = False
        RibbonTabX = New RibbonTab("3D")
        moduleConfigurationX = GetConfig()
        If Not TypeOf Me Is IWithModuleConfiguration Then
            moduleConfiguration = moduleConfigurationX
        Else
            moduleConfiguration = CType(Me, IWithModuleConfiguration).Configuration
            ' Without a "Palette3D" entry, the control's configuration overrides the GetConfig
            ' defaults, and that merged result is used from here on.
            If Not moduleConfiguration.Contains("Palette3D") Then
                moduleConfigurationX.Override(moduleConfiguration)
                moduleConfiguration = moduleConfigurationX
            End If
            ' An invalid configuration returns the bare tab with no groups and leaves
            ' ConfigurationObject unchanged.
            If Not IsConfigurationValid(moduleConfiguration) Then Return RibbonTabX
        End If

        ConfigurationObject.Configuration.Override(moduleConfiguration)
        tabGroupName = String.Empty
        ' With no TabGroup value, condition mode is left as it was; any other value turns it off.
        If ConfigurationObject.Configuration.TryGetValue("TabGroup", tabGroupName) Then
            If tabGroupName = "SimpleCondition" OrElse tabGroupName = "Condition" Then
                SetConditionMode(True)
                ParentForm.Controls("TabGroup").Visible = True
            Else
                SetConditionMode(False)
            End If
        End If

        UpdateRibbonTabModel(moduleConfiguration, RibbonTabX)
        AddViewGroup(moduleConfiguration, RibbonTabX)
        AddSelectionGroup(moduleConfiguration, RibbonTabX)
        AddVisibilityGroup(moduleConfiguration, RibbonTabX)
        AddSectionGroup(moduleConfiguration, RibbonTabX)
        AddMeasureGroup(moduleConfiguration, RibbonTabX)
        FinishRibbonTab(RibbonTabX)
        AddCameraGroup(moduleConfiguration, RibbonTabX)
        AddExportGroup(moduleConfiguration, RibbonTabX)
        Return RibbonTabX
    End Function

End Class
End Namespace
