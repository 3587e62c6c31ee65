' Builds ribbon groups for the 3D palette. One method adds a group with a single show/hide-panes
' toggle when the configuration enables that button. The other reads a clipping-plane option from
' the module configuration and derives ClippingPlanes and a hidden flag from it. When the option
' was read and is not hidden, it adds a group of two toggles, two buttons and a menu button with
' two items to the tab.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.SelectionModeTools from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    Private Sub CreateShowHidePanesTool(moduleConfig As ModuleConfiguration, ByRef ribbonTab As RibbonTab)
        ' No group is added when the configuration hides the button; the toggle's initial state
        ' comes from ConfigurationObject.ShowhidePanesButton.
        If ConfigurationObject.ShowhidePanesButtonVisible Then
            Dim ribbonGroup As New RibbonGroup(strings.ClippingPlanesGroupDisplay, strings.palette3DBase__2)

            ShowHidePanesToggleButton = New RibbonToggleButton(strings.ClippingPlanesGroupDisplay, strings.ClippingPlanesShowHideDescription, strings.clippingPlanesTooltip, RibbonButtonSize.Large, My.Resources.palette3DBase_16, My.Resources.palette3DBase_32,
                                                               ConfigurationObject.ShowhidePanesButton, strings.ClippingPlanesShowhide)

            ribbonGroup.Tools.Add(ShowHidePanesToggleButton)

            ribbonTab.Groups.Add(ribbonGroup)
        End If
    End Sub

    Private Sub CreateClippingPlaneTool(moduleConfig As ModuleConfiguration, ByRef ribbonTab As RibbonTab)
        Dim value As String = String.Empty
        Dim hidden As Boolean = False
        Dim configured As Boolean = False

        ' When the option is absent, nothing is added and ClippingPlanes keeps its previous value.
        If moduleConfig.Contains("") Then
            If moduleConfig.TryGetValue("", value) Then
                ' Each recognized value fixes ClippingPlanes and may mark the tools hidden; an
                ' unrecognized value turns clipping planes off but still lets the group be shown.
                Select Case value
                    Case ""
                        ClippingPlanes = False
                    Case ""
                        ClippingPlanes = True
                    Case ""
                        ClippingPlanes = True
                        hidden = True
                    Case ""
                        ClippingPlanes = False
                        hidden = True
                    Case Else
                        ClippingPlanes = False
                End Select
                configured = True
            Else
                ' When the key is present but its value cannot be read, the option is treated as
                ' hidden and unconfigured, so no group is built.
                hidden = True
                configured = False
            End If

            If configured AndAlso Not hidden Then
                Dim ribbonGroup As New RibbonGroup("", strings.ClippingPlanesGroup)

                If Not hidden Then
                    ' The flag is True only while the main toggle is being constructed and added
                    ' to the group.
                    _creatingClippingPlaneTools = True
                    ClippingPlanesToggleButton = New RibbonToggleButton("", strings.ClippingPlanesCaption, strings.ClippingPlanesToggleTooltip, RibbonButtonSize.Large, My.Resources.ClippingPlanes_16, My.Resources.ClippingPlanes_32,
                                                                        ClippingPlanes, strings.ClippingPlanesToggleDescription)
                    ribbonGroup.Tools.Add(ClippingPlanesToggleButton)
                    _creatingClippingPlaneTools = False

                    ClippingPlanesShowHideToggleButton = New RibbonToggleButton("", strings.ClippingPlanesShowHideCaption, strings.ClippingPlanesShowHideTooltip, RibbonButtonSize.Large, My.Resources.ClippingPlanesShowHide_16, My.Resources.ClippingPlanesShowHide_32,
                                                                                ClippingPlanesShowHide, strings.ClippingPlanesShowHideToggleDescription)
                    ' The show/hide toggle starts disabled whenever ClippingPlanes is False at
                    ' build time.
                    If Not ClippingPlanes Then
                        ClippingPlanesShowHideToggleButton.Enabled = False
                    End If
                    ribbonGroup.Tools.Add(ClippingPlanesShowHideToggleButton)

                    Dim firstButton As New RibbonButton("", strings.ClippingPlanesFirstButton, RibbonButtonSize.Large, False, My.Resources.ClippingPlanesFirst_32, strings.ClippingPlanesFirstButtonTooltip)
                    ' BeginGroup on the first plain button separates it, the second button and the
                    ' menu button from the two toggles.
                    firstButton.BeginGroup = True
                    ribbonGroup.Tools.Add(firstButton)

                    Dim secondButton As New RibbonButton("", strings.ClippingPlanesSecondButton, RibbonButtonSize.Large, False, My.Resources.ClippingPlanesSecond_32, strings.ClippingPlanesSecondButtonTooltip)
                    ribbonGroup.Tools.Add(secondButton)

                    Dim menuButton As New RibbonButton("", strings.ClippingPlanesMenuButton, RibbonButtonSize.Large, False, My.Resources.ClippingPlanesMenu_32, strings.ClippingPlanesMenuButtonTooltip)
                    ribbonGroup.Tools.Add(menuButton)

                    ' The same local is reused for the second menu item after the first has been
                    ' added.
                    Dim menuItem As New RibbonMenuItem("", strings.ClippingPlanesFirstMenuItem, False, strings.ClippingPlanesFirstMenuItemTooltip)
                    menuButton.MenuItems.Add(menuItem)

                    menuItem = New RibbonMenuItem("", strings.ClippingPlanesSecondMenuItem, False, strings.ClippingPlanesSecondMenuItemTooltip)
                    menuButton.MenuItems.Add(menuItem)
                End If

                ' The group is attached to the tab only after all of its tools are in place.
                ribbonTab.Groups.Add(ribbonGroup)
            End If
        End If
    End Sub

End Class
End Namespace
