Imports Infragistics.Win.UltraWinTree

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab, IWithModuleConfiguration


#Region " VARIABLES & CONSTANTS "

        ''' <summary>
        ''' True only while TurnOffClippingPlaneButton runs inside
        ''' TurnOffClippingPlaneButtonAndSaveClippingPlaneConfigurations, and False at all other
        ''' times in the shown code, so code reached during that call can tell it apart from other
        ''' calls.
        ''' </summary>
        Private _turningOffClippingPlaneButton As Boolean

#End Region

#Region " CONSTRUCTOR & DESTRUCTOR "
#End Region


#Region " SUPERCONSTRUCTOR & SUBDESTRUCTOR "
#End Region

#Region " G/S PROPERTIES "

#End Region

#Region " G/S PUBLIC PROPERTIES "
#End Region

#Region " G/S PPROTECTED PROPERTIES "
#End Region

#Region " METHODS "

#Region " WITH GEOMETRY 3D BASE "






#End Region

#Region " WITH CLIPPING PLANES "
#Region " ClippingPlane "

#Region " SET CLIPPING PLANES "

        ''' <summary>
        ''' Builds one ribbon group with three buttons and adds it to the tab, but only when the
        ''' configuration contains the group's key. ribbonTab is passed ByRef, yet only its Groups
        ''' collection is changed; the reference itself is never reassigned.
        ''' </summary>
        Private Sub SetRibbonButtonsWithClippingPlaneActivated(configuration As ModuleConfiguration,
                                                               ByRef ribbonTab As RibbonTab)

            Dim ribbonstring As String
            Dim newRibbonGroup As RibbonGroup
            Dim newRibbonButtonClippingPlanes As RibbonButton
            Dim newRibbonButtonMeasurement As RibbonButton
            Dim newRibbonButtonClippingPlaneShowHide As RibbonButton

            ribbonstring = String.Empty

            ' Only the presence of this key matters. Its value is never read here.
            If Not configuration.Contains("01_scene3D_ribbonGroup_clippingPlanes") Then Exit Sub

            ' The group key is the same string as the configuration key checked just above, so the
            ' presence check and the group stay tied to one name.
            newRibbonGroup = New RibbonGroup("01_scene3D_ribbonGroup_clippingPlanes",
                                             ModuleStringProvider.ribbonGroupTextClippingPlanes)

            ' The clipping-plane button is the only Large one. The measurement and show/hide
            ' buttons below are Small.
            newRibbonButtonClippingPlanes =
                     New RibbonButton("01_scene3D_button_toggle_clippingPlanes",
                                      ModuleStringProvider.ribbonButtonTextClippingPlane,
                                      RibbonButtonSize.Large,
                                      False,
                                      My.Resources.clipping_planes_32,
                                      ModuleStringProvider.ribbonButtonTooltipClippingPlaneHelp)

            newRibbonButtonMeasurement =
                     New RibbonButton("03_scene3D_button_measurement",
                                      ModuleStringProvider.ribbonButtonTextMeasurement,
                                      RibbonButtonSize.Small,
                                      False,
                                      My.Resources.measurement,
                                      ModuleStringProvider.ribbonButtonMeasurementHelp)

            newRibbonButtonClippingPlaneShowHide =
                     New RibbonButton("02_scene3D_button_toggle_clippingPlanes_show_hide",
                                      ModuleStringProvider.ribbonButtonTextShowHideClippingPlane,
                                      RibbonButtonSize.Small,
                                      False,
                                      My.Resources.clipping_planes_show_hide,
                                      ModuleStringProvider.ribbonButtonTootipShowHideClippingPlanesHelp)

            ' Tools are added in the order clipping planes, measurement, show/hide. That is not
            ' the order of the 01, 03 and 02 prefixes in the button keys.
            newRibbonGroup.Tools.Add(newRibbonButtonClippingPlanes)
            newRibbonGroup.Tools.Add(newRibbonButtonMeasurement)
            newRibbonGroup.Tools.Add(newRibbonButtonClippingPlaneShowHide)

            ' The group is added to the tab only after all three buttons are in it, so the tab
            ' never holds a partly filled group from this method.
            ribbonTab.Groups.Add(newRibbonGroup)

        End Sub
#End Region

#End Region

        ''' <summary>
        ''' Runs three steps in order: it saves the current ClippingPlanes value, resets
        ''' bucketManager, and then turns the button off with the flag raised. enable is passed
        ''' unchanged to TurnOffClippingPlaneButton and is used nowhere else here.
        ''' </summary>
        Protected Sub TurnOffClippingPlaneButtonAndSaveClippingPlaneConfigurations(enable As Boolean)

            ' The clipping planes are saved to the viewport configuration before the bucket manager is
            ' reset. Keep this order when changing the sequence.
            SaveClippingPlanesToViewportConfiguration(ClippingPlanes)
            Call bucketManager.Reset()

            ' _turningOffClippingPlaneButton is raised just before this call and lowered right after it.
            _turningOffClippingPlaneButton = True
            TurnOffClippingPlaneButton(enable)
            _turningOffClippingPlaneButton = False

        End Sub
#End Region

#End Region

#Region " EVENT HANDLERS "

#Region " WITH GEOMETRY 3D "







#End Region

#End Region

    End Class

End Namespace
