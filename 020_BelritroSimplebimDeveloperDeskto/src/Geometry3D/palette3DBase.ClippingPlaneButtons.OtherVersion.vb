' Builds the bounding-box ribbon group and reacts to the palette's ribbon toggle buttons.
' SetRibbonButtonsWithGeometryConfiguration creates the extent, mini bounding-box and bounding-box
' buttons through the three Create functions, which take their initial toggle state from
' ConfigurationObject, and stores them in BoundingBoxButtons. SetRibbonGroupShowHideAttributes
' reads a hide-groups entry from a ModuleConfiguration to set group visibility and may append an
' extra group. Each click handler flips or copies one flag, either on ConfigurationObject or on
' the palette itself, and GetIfAnyBucketInViewportIsVisible scans the viewports for a visible
' bucket.
Imports Infragistics.Win.UltraWinTree
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.ClippingPlaneButtons from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Adds the bounding box buttons.
        ''' </summary>
        Private Sub SetRibbonButtonsWithGeometryConfiguration(ribbonTab As RibbonTab)

            Dim newRibbonGroup As RibbonGroup
            Dim newRibbonToggleButtonBbox As RibbonToggleButton
            Dim newRibbonToggleButtonExtent As RibbonToggleButton
            Dim newRibbonToggleButtonMiniBbox As RibbonToggleButton

            newRibbonToggleButtonExtent = Nothing
            newRibbonToggleButtonMiniBbox = Nothing
            newRibbonToggleButtonBbox = Nothing

            ' When none of the three visibility flags is set, no group is added to the tab, but
            ' BoundingBoxButtons is still filled with buttons that are not placed in any group.
            ' Code that reads BoundingBoxButtons can therefore rely on it being assigned on both
            ' paths.
            If Not (ConfigurationObject.IsBBoxButtonVisible OrElse
                    ConfigurationObject.IsExtentDomainButtonVisible OrElse
                    ConfigurationObject.IsExtentButtonVisible) Then
                BoundingBoxButtons = New BoundingBoxToggleButtons(CreateRibbonToggleButtonBBox(),
                                                                  CreateRibbonToggleButtonExtent(),
                                                                  CreateRibbonToggleButtonMiniBBox())
                Exit Sub
            End If

            'Adding BBox Group
            newRibbonGroup = New RibbonGroup("00_scene3D_ribbonGroup_showbbox",
                                             ModuleStringProvider.ribbonGroupTextShowBBox)

            ' Buttons go into the group in the order extent, mini bounding box, bounding box, but
            ' the BoundingBoxToggleButtons constructor takes them as bounding box, extent, mini
            ' bounding box, so keep both orders when changing either. Each button's Visible comes
            ' from its own flag, so the group can hold hidden buttons.
            newRibbonToggleButtonExtent = CreateRibbonToggleButtonExtent()
            newRibbonToggleButtonExtent.Visible = ConfigurationObject.IsExtentDomainButtonVisible
            newRibbonGroup.Tools.Add(newRibbonToggleButtonExtent)

            newRibbonToggleButtonMiniBbox = CreateRibbonToggleButtonMiniBBox()
            newRibbonToggleButtonMiniBbox.Visible = ConfigurationObject.IsExtentButtonVisible
            newRibbonGroup.Tools.Add(newRibbonToggleButtonMiniBbox)

            newRibbonToggleButtonBbox = CreateRibbonToggleButtonBBox()
            newRibbonToggleButtonBbox.Visible = ConfigurationObject.IsBBoxButtonVisible
            newRibbonGroup.Tools.Add(newRibbonToggleButtonBbox)

            BoundingBoxButtons = New BoundingBoxToggleButtons(newRibbonToggleButtonBbox,
                                                              newRibbonToggleButtonExtent,
                                                              newRibbonToggleButtonMiniBbox)

            ' The group is added to the tab only after all three buttons are in it.
            ribbonTab.Groups.Add(newRibbonGroup)

        End Sub

        ''' <summary>
        ''' The mini bounding-box button starts toggled from IsExtentVisible, the same flag that
        ''' RibbonToggleButtonMiniBbox_Click flips; the caller sets its visibility from
        ''' IsExtentButtonVisible.
        ''' </summary>
        Private Function CreateRibbonToggleButtonMiniBBox() As RibbonToggleButton
            Return New RibbonToggleButton("00_scene3D_button_show_minibbox",
                                          ModuleStringProvider.ribbonButtonTextMiniBBox,
                                          ModuleStringProvider.ribbonButtonTooltipMiniBBox,
                                          RibbonButtonSize.Large,
                                          My.Resources.mini_bbox,
                                          My.Resources.mini_bbox_32,
                                          ConfigurationObject.IsExtentVisible,
                                          ModuleStringProvider.palette3DExtentHelpText)
        End Function

        ''' <summary>
        ''' The extent button starts toggled from IsExtentDomainVisible; the caller sets its
        ''' visibility from IsExtentDomainButtonVisible.
        ''' </summary>
        Private Function CreateRibbonToggleButtonExtent() As RibbonToggleButton
            Return New RibbonToggleButton("00_scene3D_button_show_domain",
                                          ModuleStringProvider.ribbonButtonTextExtentDomain,
                                          ModuleStringProvider.ribbonButtonTooltipExtentDomain,
                                          RibbonButtonSize.Large,
                                          My.Resources.extent_domain,
                                          My.Resources.extent_domain_32,
                                          ConfigurationObject.IsExtentDomainVisible,
                                          ModuleStringProvider.palette3DDomainHelpText)
        End Function

        Private Function CreateRibbonToggleButtonBBox() As RibbonToggleButton
            Return New RibbonToggleButton("00_scene3D_button_show_bbox",
                                          ModuleStringProvider.ribbonButtonTextBBox,
                                          ModuleStringProvider.ribbonButtonTooltipBBox,
                                          RibbonButtonSize.Large,
                                          My.Resources.bbox,
                                          My.Resources.bbox_32,
                                          ConfigurationObject.IsBBoxVisible,
                                          ModuleStringProvider.palette3DBBoxHelpText)
        End Function

        ''' <summary>
        ''' Traced outcomes of the hide-groups value: hide-all sets visibility False and adds the
        ''' extra group; show-all sets True and adds it; clipping planes sets True without it; other
        ''' tools sets False without it; any other text sets False and adds it. A key that exists
        ''' but whose value cannot be read changes no visibility and adds nothing.
        ''' </summary>
        Private Sub SetRibbonGroupShowHideAttributes(configuration As ModuleConfiguration,
                                                     ByRef ribbonTab As RibbonTab)

            Dim groupNames As String
            Dim ribbonHideGroup As Boolean
            Dim ribbonSupportHideGroup As Boolean
            Dim newRibbonGroup As RibbonGroup

            groupNames = String.Empty

            ribbonHideGroup = False
            ribbonSupportHideGroup = False

            ' A missing key leaves every group as it is.
            If Not configuration.Contains(ModuleStringProvider.ribbonConfigurationMapKeyHideGroups) Then Exit Sub

            If configuration.TryGetValue(ModuleStringProvider.ribbonConfigurationMapKeyHideGroups, groupNames) Then

                Select Case groupNames
                    Case ModuleStringProvider.ribbonConfigurationHideAllGroups
                        SetRibbonGroupVisible(False)

                    Case ModuleStringProvider.ribbonConfigurationShowAllGroups
                        SetRibbonGroupVisible(True)

                    Case ModuleStringProvider.ribbonConfigurationClippingPlanes
                        SetRibbonGroupVisible(True)
                        ribbonHideGroup = True

                    Case ModuleStringProvider.ribbonConfigurationOtherTools
                        SetRibbonGroupVisible(False)
                        ribbonHideGroup = True

                    Case Else
                        SetRibbonGroupVisible(False)

                End Select

                ribbonSupportHideGroup = True
            Else
                ribbonHideGroup = True
                ribbonSupportHideGroup = False
            End If

            ' The extra group has an empty caption and is added only when a value was read and its
            ' case did not set ribbonHideGroup.
            If ribbonSupportHideGroup AndAlso Not ribbonHideGroup Then
                newRibbonGroup = New RibbonGroup("05_scene3D_ribbonGroup_othertools_set_2", "")
                ribbonTab.Groups.Add(newRibbonGroup)
            End If

        End Sub

        ''' <summary>
        ''' Copies the clipping-plane tool's current visibility into the configuration instead of
        ''' toggling it, so the configuration follows whatever state the tool already holds.
        ''' </summary>
        Private Sub RibbonToggleButtonClippingPlanesVisible_Click(sender As RibbonToggleButton, e As EventArgs)
            ConfigurationObject.IsClippingPlanesVisible = ClippingPlanesTool.IsClippingPlanesVisible
        End Sub

        ''' <summary>
        ''' Flips the palette's ClippingPlanes flag and passes the new value to the scene view,
        ''' which keeps the two in step.
        ''' </summary>
        Private Sub RibbonToggleButtonClippingPlanes_Click(sender As RibbonToggleButton, e As EventArgs)

            ClippingPlanes = Not ClippingPlanes
            Scene3DView.SetClippingsPlanesFlag(ClippingPlanes)
        End Sub

        Private Sub RibbonToggleButtonMiniBbox_Click(ByVal sender As RibbonToggleButton, ByVal e As System.EventArgs)
            ConfigurationObject.IsExtentVisible = Not ConfigurationObject.IsExtentVisible
        End Sub

        ''' <summary>
        ''' Returns True at the first viewport, checked from index 0 up to _numberOfViewports minus
        ''' one, whose bucket is visible. With zero viewports, or when no viewport has a visible
        ''' bucket, it returns False.
        ''' </summary>
        Private Function GetIfAnyBucketInViewportIsVisible() As Boolean

            Dim bucketInViewportIsVisible As Boolean
            Dim lastViewportIndex As Integer
            Dim currentViewportIndex As Integer
            Dim viewportBucket As Bucket3D

            viewportBucket = Nothing
            lastViewportIndex = _numberOfViewports - 1

            For currentViewportIndex = 0 To lastViewportIndex
                ' A viewport with no bucket in _viewportBucketManager is skipped rather than treated as
                ' hidden.
                If Not _viewportBucketManager.TryGetBucket(currentViewportIndex, viewportBucket) Then Continue For
                If Not viewportBucket.IsVisible Then Continue For
                bucketInViewportIsVisible = True
                Return bucketInViewportIsVisible
            Next currentViewportIndex

            bucketInViewportIsVisible = False

            Return bucketInViewportIsVisible

        End Function

        ''' <summary>
        ''' This handler and the measurement handler each invert a palette property on every click;
        ''' the sender's own checked state is not read.
        ''' </summary>
        Private Sub RibbonToggleButtonClippingPlaneShowHide_Click(ByVal sender As RibbonToggleButton, ByVal e As System.EventArgs)
            ClippingPlanesShowHide = Not ClippingPlanesShowHide
        End Sub

        Private Sub RibbonToggleButtonMeasurement_Click(ByVal sender As RibbonToggleButton, ByVal e As System.EventArgs)
            MeasurementOn = Not MeasurementOn
        End Sub

End Class
End Namespace
