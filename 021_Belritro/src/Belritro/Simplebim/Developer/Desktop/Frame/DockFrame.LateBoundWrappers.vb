Imports System.Runtime.CompilerServices

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because this field is WithEvents, assigning it moves every Handles clause on it from the old
    ''' player to the new one, and assigning Nothing detaches them. Handlers wired through the
    ''' Add/Remove helpers below are not moved this way.
    ''' </summary>
    Public WithEvents CubePlayer As Belritro.Simplebim.Developer.Desktop.Players.CubePlayer

    ''' <summary>
    ''' Every helper here takes its target as Object and casts it with DirectCast. A target of the
    ''' wrong type throws InvalidCastException at the cast. A target of Nothing passes the cast and
    ''' then throws NullReferenceException on the member access. NoInlining keeps each helper a
    ''' separate call, so such a failure shows up under its own name in the stack trace.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetToolbarsManager(e As Object, o As Object)
        ' The dock area and the manager are both cast, so passing them in the wrong order fails.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea).ToolbarsManager = DirectCast(o, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAutoGenerateKeyTips(e As Object, o As Boolean)
        ' The value is a plain Boolean passed straight through, so the only cast that can fail
        ' here is the one on the target.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).AutoGenerateKeyTips = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetDesignerFlags(e As Object, o As Integer)
        ' The helper does not check the Integer's range, so zero, negative or any other value goes
        ' to the manager exactly as given.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).DesignerFlags = o
    End Sub

    ''' <summary>
    ''' Any Control subclass, such as a Form or a Panel, passes the second cast, so a DockFrame
    ''' itself can serve as the container.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetDockWithinContainer(e As Object, o As Object)
        ' The container must be a Control. It is the object the toolbars manager docks its areas
        ' into.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).DockWithinContainer = DirectCast(o, System.Windows.Forms.Control)
    End Sub

    ''' <summary>
    ''' Forwards the token unchanged to TypeTokens.Resolver and returns its handle. The result
    ''' matches the parameter of GetTypeFromTypeHandle, and that method's Type result matches
    ''' SetDockWithinContainerBaseType, so the three calls chain.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetTypeHandle(token As Integer) As System.RuntimeTypeHandle
        Return TypeTokens.Resolver.GetTypeHandle(token)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetTypeFromTypeHandle(e As System.RuntimeTypeHandle) As System.Type
        ' Type.GetTypeFromHandle turns the handle into its Type. A default, uninitialized handle
        ' gives Nothing rather than an exception, and that Nothing would travel on to any setter
        ' the result is passed to.
        Return System.Type.GetTypeFromHandle(e)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetDockWithinContainerBaseType(e As Object, o As System.Type)
        ' The Type is assigned without a cast, so any Type, including Nothing, gets through. Only
        ' the manager cast can fail.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).DockWithinContainerBaseType = o
    End Sub

    ''' <summary>
    ''' False shows the toolbars again. The helper keeps no record of the earlier value, so a caller
    ''' that wants to restore it must save it first.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetHideToolbars(e As Object, o As Boolean)
        ' True hides every toolbar owned by this manager, not just one.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).HideToolbars = o
    End Sub

    ''' <summary>
    ''' The enum-typed parameters here and in the setters below need no cast inside the helper.
    ''' Visual Basic still lets a caller convert an Integer outside the defined members to the enum,
    ''' and such a value is passed on unchecked.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetMenuAnimationStyle(e As Object, o As Infragistics.Win.UltraWinToolbars.MenuAnimationStyle)
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).MenuAnimationStyle = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetOffice2007UICompatibility(e As Object, o As Boolean)
        ' Follows the same pattern as SetAutoGenerateKeyTips: a Boolean setter whose only cast is
        ' on the manager.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).Office2007UICompatibility = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetRibbon(e As Object) As Object
        ' Returns the manager's Ribbon typed as Object. That value is what the Ribbon-cast helpers
        ' expect: SetRibbonAllowAutoHide, GetApplicationMenu, SetRibbonCaption,
        ' SetFileMenuButtonCaption, GetNonInheritedRibbonTabs and SetRibbonVisible.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).Ribbon
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetRibbonAllowAutoHide(e As Object, o As Infragistics.Win.DefaultableBoolean)
        DirectCast(e, Infragistics.Win.UltraWinToolbars.Ribbon).AllowAutoHide = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetApplicationMenu(e As Object) As Object
        ' The ApplicationMenu returned here has the type that GetFooterToolbar casts its argument
        ' to, so the two calls run in that order after GetRibbon.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.Ribbon).ApplicationMenu
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetFooterToolbar(e As Object) As Object
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.ApplicationMenu).FooterToolbar
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetNonInheritedTools(e As Object) As Object
        ' Any toolbar type derived from UltraToolbarBase passes this cast. The collection it
        ' returns has the type that AddNonInheritedTools casts to.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarBase).NonInheritedTools
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddNonInheritedTools(e As Object, o As Object)
        ' Arrays of reference types are covariant, so an array declared as a derived tool type,
        ' for example ButtonTool(), passes the cast to ToolBase(). An Object() array fails even
        ' when every element is a tool, and so does a List.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.NonInheritedTools).AddRange(DirectCast(o, Infragistics.Win.UltraWinToolbars.ToolBase()))
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetRibbonCaption(e As Object, o As Object)
        ' DirectCast does no conversion. A String passes, but the Integer 5 throws
        ' InvalidCastException instead of becoming "5". The same holds for every String setter in
        ' this class, and Nothing passes as a Nothing caption.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.Ribbon).Caption = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetFileMenuButtonCaption(e As Object, o As Object)
        DirectCast(e, Infragistics.Win.UltraWinToolbars.Ribbon).FileMenuButtonCaption = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetRibbonTabCaption(e As Object, o As Object)
        ' This casts to RibbonTab, not Ribbon, so the object from GetRibbon fails here. Pass a
        ' single tab instead.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.RibbonTab).Caption = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetRibbonTabVisible(e As Object, o As Boolean)
        DirectCast(e, Infragistics.Win.UltraWinToolbars.RibbonTab).Visible = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetNonInheritedRibbonTabs(e As Object) As Object
        ' The collection returned here goes to AddNonInheritedRibbonTabs, which needs a RibbonTab
        ' array. A single RibbonTab that is not wrapped in an array fails that cast.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.Ribbon).NonInheritedRibbonTabs
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddNonInheritedRibbonTabs(e As Object, o As Object)
        DirectCast(e, Infragistics.Win.UltraWinToolbars.NonInheritedRibbonTabs).AddRange(DirectCast(o, Infragistics.Win.UltraWinToolbars.RibbonTab()))
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetRibbonVisible(e As Object, o As Boolean)
        ' This sets visibility for the whole ribbon. SetRibbonTabVisible sets it for one tab.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.Ribbon).Visible = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetShowFullMenusDelay(e As Object, o As Integer)
        ' The delay is written exactly as given, with no range check.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).ShowFullMenusDelay = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetToolbarStyle(e As Object, o As Infragistics.Win.UltraWinToolbars.ToolbarStyle)
        ' The helper's name mentions ToolbarStyle, but it writes the manager's Style property.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).Style = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetToolImage() As Object
        ' Each resource getter returns Object, so its result can go straight into an Object
        ' parameter, such as SetAppearanceImage's, with no cast at the call site.
        Return My.Resources.Resources.ToolImage
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAppearanceImage(e As Object, o As Object)
        ' The image is assigned without a cast, so only the Appearance cast can fail. An object of
        ' any type reaches the property.
        DirectCast(e, Infragistics.Win.Appearance).Image = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetSharedProps(e As Object) As Object
        ' This accepts any ToolBase. The helpers that take tool properties (GetAppearancesSmall,
        ' GetAppearancesLarge, SetToolCaption and SetToolDisplayStyle) cast to ToolPropsBase, so
        ' whatever is passed on to them must derive from that type.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.ToolBase).SharedPropsInternal
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetAppearancesSmall(e As Object) As Object
        ' The collection returned here has the type that SetToolAppearance casts its first
        ' argument to.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.ToolPropsBase).AppearancesSmall
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetToolAppearance(e As Object, o As Object)
        ' The appearance is cast to AppearanceBase, not to Appearance, so any object derived from
        ' that base is accepted.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.ToolAppearances).Appearance = DirectCast(o, Infragistics.Win.AppearanceBase)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetToolCaption(e As Object, o As Object)
        DirectCast(e, Infragistics.Win.UltraWinToolbars.ToolPropsBase).Caption = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetToolDisplayStyle(e As Object, o As Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        ' DisplayStyle is set on the properties object, not on the tool itself, so pass the result
        ' of GetSharedProps.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.ToolPropsBase).DisplayStyle = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetRibbonHelpImage() As Object
        Return My.Resources.Resources.RIBBON_HELP
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetAppearancesLarge(e As Object) As Object
        ' This is the large counterpart of GetAppearancesSmall. Its result also feeds
        ' SetToolAppearance, so small and large images are set through the same setter on
        ' different collections.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.ToolPropsBase).AppearancesLarge
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetLargeToolImage() As Object
        Return My.Resources.Resources.LargeToolImage
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetTools(e As Object) As Object
        ' AddTools casts to RootToolsCollection and AddNonInheritedTools casts to
        ' NonInheritedTools. Pair each collection getter with its own adder.
        Return DirectCast(e, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).Tools
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddTools(e As Object, o As Object)
        ' The same array covariance applies here as in AddNonInheritedTools: a derived tool array
        ' passes, while an Object array or a List fails.
        DirectCast(e, Infragistics.Win.UltraWinToolbars.RootToolsCollection).AddRange(DirectCast(o, Infragistics.Win.UltraWinToolbars.ToolBase()))
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetDockAreaRight(e As Object) As Object
        ' This reads a field of the form, so e must be a DockFrame or a subclass. The field is
        ' read at call time, so a call made before the field is assigned returns whatever it holds
        ' then.
        Return DirectCast(e, DockFrame)._Form1_Toolbars_Dock_Area_Right
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetDockAreaTop(e As Object) As Object
        Return DirectCast(e, DockFrame)._Form1_Toolbars_Dock_Area_Top
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetDockAreaBottom(e As Object) As Object
        Return DirectCast(e, DockFrame)._Form1_Toolbars_Dock_Area_Bottom
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAppearanceBackColor(e As Object, o As System.Drawing.Color)
        ' Color is a structure, so the Appearance gets a copy. Changing the caller's variable
        ' afterwards does not affect it.
        DirectCast(e, Infragistics.Win.Appearance).BackColor = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetAppearanceFontData(e As Object) As Object
        ' The FontData returned here has the type that SetFontSizeInPoints casts to, so the font
        ' size is set in two calls: get, then set.
        Return DirectCast(e, Infragistics.Win.Appearance).FontData
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetFontSizeInPoints(e As Object, o As Single)
        ' The size is a Single in points, for example 9.0F. The helper passes it on without a
        ' range check.
        DirectCast(e, Infragistics.Win.FontData).SizeInPoints = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetBlack() As System.Drawing.Color
        ' Returns a Color structure, which can be passed to SetAppearanceForeColor or
        ' SetAppearanceBackColor.
        Return System.Drawing.Color.Black
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAppearanceForeColor(e As Object, o As System.Drawing.Color)
        DirectCast(e, Infragistics.Win.Appearance).ForeColor = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelAppearance(e As Object, o As Object)
        ' A status panel takes its appearance through this helper, while toolbar tools use
        ' SetToolAppearance. The two are not interchangeable because their first casts differ.
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).Appearance = DirectCast(o, Infragistics.Win.AppearanceBase)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelBorderStyle(e As Object, o As Infragistics.Win.UIElementBorderStyle)
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).BorderStyle = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetKey(e As Object, o As Object)
        ' This casts to KeyedSubObjectBase rather than to a panel type, so it accepts any object
        ' derived from that base.
        DirectCast(e, Infragistics.Shared.KeyedSubObjectBase).Key = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelPadding(e As Object, o As System.Drawing.Size)
        ' Size is a structure passed by value, so the panel keeps its own copy.
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).Padding = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelSizingMode(e As Object, o As Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).SizingMode = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelWrapText(e As Object, o As Infragistics.Win.DefaultableBoolean)
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).WrapText = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetProgressBarInfo(e As Object) As Object
        ' The ProgressBarInfo returned here is what SetProgressBarStyle casts to. The progress
        ' style is set on this object, not on the panel.
        Return DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).ProgressBarInfo
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetProgressBarStyle(e As Object, o As Infragistics.Win.UltraWinProgressBar.ProgressBarStyle)
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.ProgressBarInfo).Style = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelStyle(e As Object, o As Infragistics.Win.UltraWinStatusBar.PanelStyle)
        ' This is the panel's own Style. SetProgressBarStyle sets the style of its progress bar.
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).Style = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetPanelVisible(e As Object, o As Boolean)
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel).Visible = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetFirstPanelResource() As Object
        ' Like the other resource getters, this returns the resource typed as Object, so the
        ' caller needs no cast to pass it on.
        Return My.Resources.Resources.FirstPanelResource
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetSecondPanelResource() As Object
        Return My.Resources.Resources.SecondPanelResource
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetThirdPanelResource() As Object
        Return My.Resources.Resources.ThirdPanelResource
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetPanels(e As Object) As Object
        ' The panel collection returned here has the type that AddPanels casts to.
        Return DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusBar).Panels
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddPanels(e As Object, o As Object)
        ' The argument must be a panel array. A single panel, an Object() array or a List(Of
        ' UltraStatusPanel) fails the cast.
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusPanelsCollection).AddRange(DirectCast(o, Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()))
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetStatusBarText(e As Object, o As Object)
        ' This sets the status bar's own Text, not the text of any panel.
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusBar).Text = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetUseOsThemes(e As Object, o As Infragistics.Win.DefaultableBoolean)
        ' DefaultableBoolean also has a Default value, which leaves theming to the control's own
        ' setting.
        DirectCast(e, Infragistics.Win.UltraControlBase).UseOsThemes = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetStatusBarViewStyle(e As Object, o As Infragistics.Win.UltraWinStatusBar.ViewStyle)
        ' ViewStyle takes the typed enum value as given.
        DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusBar).ViewStyle = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetOpenFileDialog(e As Object) As Object
        ' OpenFileDialog1 is read from the DockFrame at call time. SetAutoUpgradeEnabled and
        ' SetDefaultExt cast to FileDialog, the base of both OpenFileDialog and SaveFileDialog, so
        ' either kind of dialog can be passed to them.
        Return DirectCast(e, DockFrame).OpenFileDialog1
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAutoUpgradeEnabled(e As Object, o As Boolean)
        DirectCast(e, System.Windows.Forms.FileDialog).AutoUpgradeEnabled = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetDefaultExt(e As Object, o As Object)
        DirectCast(e, System.Windows.Forms.FileDialog).DefaultExt = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetToolTipManager(e As Object) As Object
        ' UltraToolTipManager1 is read from the form. Its result is the type that
        ' SetContainingControl casts to.
        Return DirectCast(e, DockFrame).UltraToolTipManager1
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetContainingControl(e As Object, o As Object)
        ' Any Control passes the second cast. The form itself is one choice.
        DirectCast(e, Infragistics.Win.UltraWinToolTip.UltraToolTipManager).ContainingControl = DirectCast(o, System.Windows.Forms.Control)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAutoScaleDimensions(e As Object, o As System.Drawing.SizeF)
        ' Form derives from ContainerControl, so a DockFrame passes this cast, as it does in
        ' SetAutoScaleMode.
        DirectCast(e, System.Windows.Forms.ContainerControl).AutoScaleDimensions = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetAutoScaleMode(e As Object, o As System.Windows.Forms.AutoScaleMode)
        DirectCast(e, System.Windows.Forms.ContainerControl).AutoScaleMode = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetWhite() As System.Drawing.Color
        ' Returns White, typically passed on to SetFormBackColor or an appearance setter.
        Return System.Drawing.Color.White
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetFormBackColor(e As Object, o As System.Drawing.Color)
        DirectCast(e, System.Windows.Forms.Form).BackColor = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetClientSize(e As Object, o As System.Drawing.Size)
        ' ClientSize excludes the borders and title bar, so the form's outer size ends up larger
        ' than the value given.
        DirectCast(e, System.Windows.Forms.Form).ClientSize = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Function GetControls(e As Object) As Object
        ' This works for any Control, not only the form. Its result is the collection that
        ' AddControl casts to.
        Return DirectCast(e, System.Windows.Forms.Control).Controls
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddControl(e As Object, o As Object)
        ' Adding a control that already has a parent moves it into this collection and removes it
        ' from the old one.
        DirectCast(e, System.Windows.Forms.Control.ControlCollection).Add(DirectCast(o, System.Windows.Forms.Control))
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetMinimumSize(e As Object, o As System.Drawing.Size)
        ' In Windows Forms, a MinimumSize of 0 by 0 means no minimum.
        DirectCast(e, System.Windows.Forms.Form).MinimumSize = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetControlName(e As Object, o As Object)
        ' The Name must be a String. Nothing passes the cast, as it does for the other String
        ' setters.
        DirectCast(e, System.Windows.Forms.Control).Name = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetStartPosition(e As Object, o As System.Windows.Forms.FormStartPosition)
        ' StartPosition only affects where the form first appears, so it matters only if set
        ' before the form is shown.
        DirectCast(e, System.Windows.Forms.Form).StartPosition = o
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub SetFormText(e As Object, o As Object)
        ' This sets the form's title text. It differs from SetStatusBarText because the cast
        ' target differs.
        DirectCast(e, System.Windows.Forms.Form).Text = DirectCast(o, String)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub EndInitialization(e As Object)
        ' The target must implement ISupportInitialize. That interface pairs EndInit with a
        ' BeginInit made on the same object.
        DirectCast(e, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub ResumeControlLayout(e As Object, o As Boolean)
        ' True makes any pending layout run immediately, while False only re-enables layout
        ' without forcing it.
        DirectCast(e, System.Windows.Forms.Control).ResumeLayout(o)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemovePanelClick(e As Object, o As Object)
        ' Removal needs a PanelClickEventHandler equal to the one that was added. A delegate of
        ' another type with the same signature fails the cast.
        RemoveHandler DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusBar).PanelClick, DirectCast(o, Infragistics.Win.UltraWinStatusBar.PanelClickEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddPanelClick(e As Object, o As Object)
        ' This adds without checking for duplicates, so pair it with RemovePanelClick, as with the
        ' other Add helpers below.
        AddHandler DirectCast(e, Infragistics.Win.UltraWinStatusBar.UltraStatusBar).PanelClick, DirectCast(o, Infragistics.Win.UltraWinStatusBar.PanelClickEventHandler)
    End Sub

    ''' <summary>
    ''' The same pairing applies to Timer.Tick: an extra add makes each tick run the handler again,
    ''' once for each time it was added.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemoveTick(e As Object, o As Object)
        ' The delegate must be a System.EventHandler. The target must be a Windows Forms Timer,
        ' not a threading or timers Timer.
        RemoveHandler DirectCast(e, System.Windows.Forms.Timer).Tick, DirectCast(o, System.EventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddTick(e As Object, o As Object)
        ' Adding a handler does not start the timer. Whether it fires depends on the timer's own
        ' Enabled state.
        AddHandler DirectCast(e, System.Windows.Forms.Timer).Tick, DirectCast(o, System.EventHandler)
    End Sub

    ''' <summary>
    ''' RemoveHandler only detaches a delegate equal to one that was added. Removing one that was
    ''' never attached, or Nothing, does nothing. The delegate passed must be exactly this
    ''' CubePlayer handler type, because a different delegate type with the same signature fails the
    ''' cast.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemoveCubeClosed(e As Object, o As Object)
        RemoveHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer).CubeClosed, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer.CubeClosedEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemoveImportModelFromFileRequested(e As Object, o As Object)
        ' AddressOf on the same instance method of the same object builds an equal delegate. A
        ' fresh AddressOf at removal time therefore matches the one that was added.
        RemoveHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer).ImportModelFromFileRequested, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer.ImportModelFromFileRequestedEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemoveExportModelToFileRequested(e As Object, o As Object)
        ' The same equality rule holds here: only a delegate matching an added one is detached.
        RemoveHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer).ExportModelToFileRequested, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer.ExportModelToFileRequestedEventHandler)
    End Sub

    ''' <summary>
    ''' AddHandler does not check for duplicates. Attaching the same delegate twice makes the
    ''' handler run twice per event, so pair each add with a remove before attaching again.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddCubeClosed(e As Object, o As Object)
        AddHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer).CubeClosed, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer.CubeClosedEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddImportModelFromFileRequested(e As Object, o As Object)
        ' Like AddCubeClosed, a second add without a remove makes the handler run twice for each
        ' request.
        AddHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer).ImportModelFromFileRequested, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer.ImportModelFromFileRequestedEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddExportModelToFileRequested(e As Object, o As Object)
        ' The delegate must be ExportModelToFileRequestedEventHandler. A handler typed for the
        ' import event fails the cast even if it has the same signature.
        AddHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer).ExportModelToFileRequested, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.CubePlayer.ExportModelToFileRequestedEventHandler)
    End Sub

    ''' <summary>
    ''' These handlers hang on SingleModelPlayer, not CubePlayer, so the target must be a
    ''' SingleModelPlayer or derived from it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemoveModelViewActivated(e As Object, o As Object)
        RemoveHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer).ModelViewActivated, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer.ModelViewActivatedEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub RemoveOpenWorkspaceRequested(e As Object, o As Object)
        ' The target cast is to SingleModelPlayer, so a CubePlayer passes only if it derives from
        ' SingleModelPlayer.
        RemoveHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer).OpenWorkspaceRequested, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer.OpenWorkspaceRequestedEventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub AddModelViewActivated(e As Object, o As Object)
        ' This pairs with RemoveModelViewActivated. The delegate type must be the one declared on
        ' SingleModelPlayer.
        AddHandler DirectCast(e, Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer).ModelViewActivated, DirectCast(o, Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer.ModelViewActivatedEventHandler)
    End Sub

End Class
End Namespace
