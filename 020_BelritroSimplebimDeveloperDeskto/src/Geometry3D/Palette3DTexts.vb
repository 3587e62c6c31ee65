' Texts and keys the 3D palette files name (strings, ModuleStringProvider, DesktopResources,
' CubistConfiguration, ModuleConstants) with no resource or declaration in the first commit: the
' texts are plain words made from their names, the configuration keys are their own names.
Namespace Geometry3D

    ''' <summary>Ribbon texts of the 3D palette.</summary>
    Friend NotInheritable Class strings
        ''' <summary>
        ''' Shared ReadOnly auto-properties get their value once, when the class is first used, and
        ''' cannot be reassigned outside a Shared constructor. Every caller therefore reads the same
        ''' text, and editing a literal here changes it everywhere it is read.
        ''' </summary>
        Friend Shared ReadOnly Property ClippingPlanesCaption As String = "Clipping planes caption"
        Friend Shared ReadOnly Property ClippingPlanesFirstButton As String = "Clipping planes first button"
        Friend Shared ReadOnly Property ClippingPlanesFirstButtonTooltip As String = "Clipping planes first button tooltip"
        ''' <summary>
        ''' Menu item texts are properties apart from the button texts above them, so a button and
        ''' its matching menu entry can be worded differently without affecting each other.
        ''' </summary>
        Friend Shared ReadOnly Property ClippingPlanesFirstMenuItem As String = "Clipping planes first menu item"
        Friend Shared ReadOnly Property ClippingPlanesFirstMenuItemTooltip As String = "Clipping planes first menu item tooltip"
        Friend Shared ReadOnly Property ClippingPlanesGroup As String = "Clipping planes group"
        Friend Shared ReadOnly Property ClippingPlanesGroupDisplay As String = "Clipping planes group display"
        Friend Shared ReadOnly Property ClippingPlanesMenuButton As String = "Clipping planes menu button"
        Friend Shared ReadOnly Property ClippingPlanesMenuButtonTooltip As String = "Clipping planes menu button tooltip"
        Friend Shared ReadOnly Property ClippingPlanesSecondButton As String = "Clipping planes second button"
        Friend Shared ReadOnly Property ClippingPlanesSecondButtonTooltip As String = "Clipping planes second button tooltip"
        Friend Shared ReadOnly Property ClippingPlanesSecondMenuItem As String = "Clipping planes second menu item"
        Friend Shared ReadOnly Property ClippingPlanesSecondMenuItemTooltip As String = "Clipping planes second menu item tooltip"
        ''' <summary>
        ''' The show-hide caption, description, toggle description and tooltip are four independent
        ''' strings. Rewording one of them does not carry over to the others.
        ''' </summary>
        Friend Shared ReadOnly Property ClippingPlanesShowHideCaption As String = "Clipping planes show hide caption"
        Friend Shared ReadOnly Property ClippingPlanesShowHideDescription As String = "Clipping planes show hide description"
        Friend Shared ReadOnly Property ClippingPlanesShowHideToggleDescription As String = "Clipping planes show hide toggle description"
        Friend Shared ReadOnly Property ClippingPlanesShowHideTooltip As String = "Clipping planes show hide tooltip"
        ''' <summary>
        ''' ClippingPlanesShowhide is a different name from the ClippingPlanesShowHide entries
        ''' beside it. Visual Basic ignores letter case in identifiers, so a new property that
        ''' differs from an existing one only by case would not compile.
        ''' </summary>
        Friend Shared ReadOnly Property ClippingPlanesShowhide As String = "Clipping planes showhide"
        Friend Shared ReadOnly Property ClippingPlanesToggleDescription As String = "Clipping planes toggle description"
        Friend Shared ReadOnly Property ClippingPlanesToggleTooltip As String = "Clipping planes toggle tooltip"
        ''' <summary>
        ''' The drag-and-drop texts come as a base entry plus data, objects and toggle variants.
        ''' Each variant holds its own literal.
        ''' </summary>
        Friend Shared ReadOnly Property DragAndDrop As String = "Drag and drop"
        Friend Shared ReadOnly Property DragAndDropData As String = "Drag and drop data"
        Friend Shared ReadOnly Property DragAndDropDataTooltip As String = "Drag and drop data tooltip"
        Friend Shared ReadOnly Property DragAndDropObjects As String = "Drag and drop objects"
        Friend Shared ReadOnly Property DragAndDropObjectsTooltip As String = "Drag and drop objects tooltip"
        Friend Shared ReadOnly Property DragAndDropToggleCaption As String = "Drag and drop toggle caption"
        Friend Shared ReadOnly Property DragAndDropToggleDescription As String = "Drag and drop toggle description"
        Friend Shared ReadOnly Property DragAndDropToggleTooltip As String = "Drag and drop toggle tooltip"
        Friend Shared ReadOnly Property DragAndDropTooltip As String = "Drag and drop tooltip"
        ''' <summary>
        ''' DragAndDropTooltipTooltip is a separate entry from DragAndDropTooltip and has its own
        ''' text, "Drag and drop tooltip tooltip".
        ''' </summary>
        Friend Shared ReadOnly Property DragAndDropTooltipTooltip As String = "Drag and drop tooltip tooltip"
        ''' <summary>
        ''' clippingPlanesTooltip starts in lower case while its text starts with a capital. Because
        ''' names are case-insensitive, callers may spell it either way, and no
        ''' ClippingPlanesTooltip can be declared next to it.
        ''' </summary>
        Friend Shared ReadOnly Property clippingPlanesTooltip As String = "Clipping planes tooltip"
        ''' <summary>
        ''' The two numbered entries differ only in their trailing digit. For example,
        ''' palette3DBase__2 gives "3D palette 2".
        ''' </summary>
        Friend Shared ReadOnly Property palette3DBase__1 As String = "3D palette 1"
        Friend Shared ReadOnly Property palette3DBase__2 As String = "3D palette 2"
    End Class

    ''' <summary>Ribbon and help texts of the 3D palette.</summary>
    Friend NotInheritable Class ModuleStringProvider
        ''' <summary>
        ''' The three help texts cover the bounding box, domain and extent. They are separate from
        ''' the button and tooltip texts further down.
        ''' </summary>
        Friend Shared ReadOnly Property palette3DBBoxHelpText As String = "Bounding box help text"
        Friend Shared ReadOnly Property palette3DDomainHelpText As String = "Domain help text"
        Friend Shared ReadOnly Property palette3DExtentHelpText As String = "Extent help text"
        Friend Shared ReadOnly Property ribbonButtonMeasurementHelp As String = "Measurement help"
        ''' <summary>
        ''' ribbonButtonTextBBox and ribbonButtonTooltipBBox hold the same text, "Bounding box". The
        ''' extent domain and mini bounding box pairs repeat their texts in the same way. Editing
        ''' one member of a pair leaves its partner unchanged.
        ''' </summary>
        Friend Shared ReadOnly Property ribbonButtonTextBBox As String = "Bounding box"
        Friend Shared ReadOnly Property ribbonButtonTextClippingPlane As String = "Clipping plane"
        Friend Shared ReadOnly Property ribbonButtonTextExtentDomain As String = "Extent domain"
        Friend Shared ReadOnly Property ribbonButtonTextMeasurement As String = "Measurement"
        Friend Shared ReadOnly Property ribbonButtonTextMiniBBox As String = "Mini bounding box"
        Friend Shared ReadOnly Property ribbonButtonTextShowHideClippingPlane As String = "Show hide clipping plane"
        Friend Shared ReadOnly Property ribbonButtonTooltipBBox As String = "Bounding box"
        Friend Shared ReadOnly Property ribbonButtonTooltipClippingPlaneHelp As String = "Clipping plane help"
        Friend Shared ReadOnly Property ribbonButtonTooltipExtentDomain As String = "Extent domain"
        Friend Shared ReadOnly Property ribbonButtonTooltipMiniBBox As String = "Mini bounding box"
        ''' <summary>
        ''' The name is used exactly as it is spelled here. References must match it letter for
        ''' letter, apart from case.
        ''' </summary>
        Friend Shared ReadOnly Property ribbonButtonTootipShowHideClippingPlanesHelp As String = "Show hide clipping planes help"
        ''' <summary>
        ''' ribbonConfigurationClippingPlanes and ribbonGroupTextClippingPlanes both read "Clipping
        ''' planes" but are independent values.
        ''' </summary>
        Friend Shared ReadOnly Property ribbonConfigurationClippingPlanes As String = "Clipping planes"
        ''' <summary>
        ''' The show-all and hide-all entries are separate strings from
        ''' ribbonConfigurationMapKeyHideGroups, whose text is "Hide groups".
        ''' </summary>
        Friend Shared ReadOnly Property ribbonConfigurationHideAllGroups As String = "Hide all groups"
        Friend Shared ReadOnly Property ribbonConfigurationMapKeyHideGroups As String = "Hide groups"
        Friend Shared ReadOnly Property ribbonConfigurationOtherTools As String = "Other tools"
        Friend Shared ReadOnly Property ribbonConfigurationShowAllGroups As String = "Show all groups"
        Friend Shared ReadOnly Property ribbonGroupTextClippingPlanes As String = "Clipping planes"
        Friend Shared ReadOnly Property ribbonGroupTextShowBBox As String = "Show bounding box"
    End Class

    ''' <summary>Configuration titles and default values of the 3D palette.</summary>
    Friend NotInheritable Class DesktopResources
        ''' <summary>
        ''' The titles here are plain text with no formatting placeholders. A caller can show them
        ''' directly without filling in any values.
        ''' </summary>
        Friend Shared ReadOnly Property CommonProperties As String = "Common properties"
        Friend Shared ReadOnly Property Design As String = "Design"
        Friend Shared ReadOnly Property OpenOnborderingState As String = "Open onbordering state"
        Friend Shared ReadOnly Property PointAddMode As String = "Point add mode"
        Friend Shared ReadOnly Property PointDiameterValue As String = "Point diameter value"
        Friend Shared ReadOnly Property PrismName As String = "Prism name"
        Friend Shared ReadOnly Property SettingsNeededForCorrectFunctioning As String = "Settings needed for correct functioning"
        Friend Shared ReadOnly Property ShowEditRibbon As String = "Show edit ribbon"
        ''' <summary>
        ''' SnapToBorders is read like the other entries. A caller gets only the literal text, with
        ''' no setting attached to it.
        ''' </summary>
        Friend Shared ReadOnly Property SnapToBorders As String = "Snap to borders"
    End Class

    ''' <summary>Configuration keys of the 3D palette's tools.</summary>
    Friend NotInheritable Class CubistConfiguration
        ''' <summary>
        ''' The key strings keep the underscores and letter case of their names, as in
        ''' "Enable_drag_and_drop". Anything written under these keys therefore uses exactly that
        ''' spelling.
        ''' </summary>
        Friend Shared ReadOnly Property Enable_clipping As String = "Enable_clipping"
        Friend Shared ReadOnly Property Enable_drag_and_drop As String = "Enable_drag_and_drop"
        Friend Shared ReadOnly Property Enable_fly As String = "Enable_fly"
        ''' <summary>
        ''' The class has four keys in total: clipping, drag and drop, fly and shoot. A new tool key
        ''' would be added here in the same form.
        ''' </summary>
        Friend Shared ReadOnly Property Enable_shoot As String = "Enable_shoot"
    End Class

    ''' <summary>Configuration item names of the 3D palette.</summary>
    Friend NotInheritable Class ModuleConstants
        ''' <summary>
        ''' Each value is its property name with the "NAMEOF_" prefix removed. For example,
        ''' NAMEOF_Geometry3DItemColor gives "Geometry3DItemColor".
        ''' </summary>
        Friend Shared ReadOnly Property NAMEOF_Geometry3DItem As String = "Geometry3DItem"
        Friend Shared ReadOnly Property NAMEOF_Geometry3DItemColor As String = "Geometry3DItemColor"
        Friend Shared ReadOnly Property NAMEOF_Geometry3DItemIdentity As String = "Geometry3DItemIdentity"
        Friend Shared ReadOnly Property NAMEOF_Geometry3DItemText As String = "Geometry3DItemText"
        ''' <summary>
        ''' NAMEOF_SpecialAttributes follows the same rule and gives "SpecialAttributes". Unlike the
        ''' other four entries, it does not share the Geometry3DItem stem.
        ''' </summary>
        Friend Shared ReadOnly Property NAMEOF_SpecialAttributes As String = "SpecialAttributes"
    End Class

End Namespace
