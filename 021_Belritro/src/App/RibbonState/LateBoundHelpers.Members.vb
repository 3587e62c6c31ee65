' The late-bound accessors the LateBoundHelpers files call and no file declares, written from their
' callers: each reads or sets the member its name gives on the object handed in (toolbar tools,
' ribbon model items of part 020, frame configuration, exchange sequences, module infos), the way
' ModuleMenuBuilder.LateBoundAccessors.Repeat.vb writes the ones of the other version.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Namespace App.RibbonState
  Partial Friend Class LateBoundHelpers

    ' Contextual tab groups of the four tab contexts (InitializeRibbon creates them).
    Private PaletteTabGroup, CanvasTabGroup, WorkspaceTabGroup, ViewTabGroup As ContextualTabGroup
    Private _currentModelId As Guid
    Private _workspaceManager As Object
    ' The toolbars manager (_ribbon holds its Ribbon).
    Private _toolbar As UltraToolbarsManager
    Private _stateButtonTools, _menuTools, _headerHandle, _galleryTools As Object
    Private Const STF_APP_NAME As String = ""

#Region "Instance helpers"

    ''' <summary>
    ''' Returns Nothing until SetToolbar has run. Each helper below that dereferences GetToolbar()
    ''' would then throw NullReferenceException, so SetToolbar has to come first.
    ''' </summary>
    Private Function GetToolbar() As UltraToolbarsManager
      Return _toolbar
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException for any object that is not an UltraToolbarsManager.
    ''' Nothing passes the cast and clears the stored manager.
    ''' </summary>
    Private Sub SetToolbar(value As Object)
      _toolbar = DirectCast(value, UltraToolbarsManager)
    End Sub

    ''' <summary>
    ''' Stored as Object with no cast, so any later use of its members resolves at run time.
    ''' </summary>
    Private Sub SetWorkspaceManager(value As Object)
      _workspaceManager = value
    End Sub

    ' The ribbon's minimized state.
    Private Sub SetPendingRefresh(value As Boolean)
      ' Whatever the name says, the argument goes straight to IsMinimized. OnWorkspaceOpening
      ' passes False, so opening a workspace expands a minimized ribbon.
      GetToolbar().Ribbon.IsMinimized = value
    End Sub

    ''' <summary>
    ''' OnWorkspaceOpening sets this to True before RefreshLayout, so that repaint already includes
    ''' the shown ribbon.
    ''' </summary>
    Private Sub SetVisibilityState(value As Boolean)
      GetToolbar().Ribbon.Visible = value
    End Sub

    ''' <summary>
    ''' Repaints the toolbars manager. Calling it after the minimized and visible changes lets one
    ''' pass reflect both.
    ''' </summary>
    Private Sub RefreshLayout()
      GetToolbar().Refresh()
    End Sub

    Private Sub SetLocked(value As Boolean)
      GetToolbar().LockToolbars = value
    End Sub

    ' The frame's title (UpdateRibbonTab retitles the window).
    Private WriteOnly Property Text As String
      Set(value As String)
        ' A title set while _mruControl is Nothing is dropped, not kept for later, so it has to be
        ' set again once that control exists.
        If _mruControl IsNot Nothing Then _mruControl.Text = value
      End Set
    End Property

    ''' <summary>
    ''' Runs once every tab exists: adds the contextual tab groups of the palette, canvas, workspace
    ''' and model-view tabs and hooks the toolbar events to the handlers of Frame.Helpers.
    ''' </summary>
    Private Sub InitializeRibbon()
      Dim groups As ContextualTabGroupCollection = GetToolbar().Ribbon.ContextualTabGroups
      ' Each group gets a key and then a caption. Only the model-view group has a caption that
      ' differs from its key, because of the space.
      PaletteTabGroup = New ContextualTabGroup("Palette", "Palette")
      CanvasTabGroup = New ContextualTabGroup("Canvas", "Canvas")
      WorkspaceTabGroup = New ContextualTabGroup("Workspace", "Workspace")
      ViewTabGroup = New ContextualTabGroup("ModelView", "Model View")
      ' The array literal runs the same hide-then-add steps for the groups in the order palette,
      ' canvas, workspace, model view, which also becomes their order in the collection.
      For Each group As ContextualTabGroup In New ContextualTabGroup() {PaletteTabGroup, CanvasTabGroup, WorkspaceTabGroup, ViewTabGroup}
        ' Groups start hidden, so no contextual header shows until code sets Visible on that group
        ' again.
        group.Visible = False
        groups.Add(group)
      Next
      ' AddHandler runs on every call, so calling InitializeRibbon twice attaches each of these
      ' five handlers twice, and every toolbar event then reaches its handler two times.
      AddHandler GetToolbar().ToolClick, AddressOf OnToolClick
      AddHandler GetToolbar().AfterRibbonTabSelected, AddressOf OnRibbonTabClick
      AddHandler GetToolbar().ToolValueChanged, AddressOf OnRibbonToolValueChanged
      AddHandler GetToolbar().BeforeToolActivate, AddressOf OnToolDroppingDown
      AddHandler GetToolbar().MouseEnterElement, AddressOf OnRibbonMouseEnterElement
    End Sub

#End Region

#Region "Strings and values"

    ''' <summary>
    ''' StrComp returns -1, 0 or 1. Binary compares character codes, so case counts, while Text
    ''' ignores case. SyncTextBox passes False, so "abc" against "ABC" is nonzero and the toolbar
    ''' text is rewritten. StrComp treats Nothing as zero-length, so Nothing and "" compare as 0.
    ''' </summary>
    Private Shared Function CompareStrings(a As String, b As String, Optional textCompare As Boolean = False) As Integer
      Return StrComp(a, b, If(textCompare, CompareMethod.Text, CompareMethod.Binary))
    End Function
    ''' <summary>
    ''' String.Concat(Object, Object) treats a Nothing argument as no text. If ProcessPanelUpdate
    ''' gets a Nothing module name, it still builds a message from the resource prefix alone.
    ''' </summary>
    Private Shared Function ConcatStrings(a As Object, b As Object) As String
      Return String.Concat(a, b)
    End Function
    ''' <summary>
    ''' String.Replace throws ArgumentNullException if value or oldText is Nothing. Every occurrence
    ''' is replaced, scanning left to right.
    ''' </summary>
    Private Shared Function ReplaceText(value As String, oldText As String, newText As String) As String
      Return value.Replace(oldText, newText)
    End Function
    Private Shared Function GetStringLength(value As String) As Integer
      Return value.Length
    End Function
    ''' <summary>
    ''' Throws ArgumentOutOfRangeException unless start and start plus length both lie inside the
    ''' string. For "ribbon", (2, 3) gives "bbo".
    ''' </summary>
    Private Shared Function GetSubstring(value As String, start As Integer, length As Integer) As String
      Return value.Substring(start, length)
    End Function
    ''' <summary>
    ''' Returns everything from start onward. A start equal to the length gives no characters, and a
    ''' start beyond it throws.
    ''' </summary>
    Private Shared Function GetStringSuffix(value As String, start As Integer) As String
      Return value.Substring(start)
    End Function
    ''' <summary>
    ''' Cuts length characters out at start. For "ribbon", (1, 2) removes "ib" and leaves "rbon".
    ''' </summary>
    Private Shared Function RemoveSubstring(value As String, start As Integer, length As Integer) As String
      Return value.Remove(start, length)
    End Function
    ''' <summary>
    ''' With no comparison argument, StartsWith, EndsWith and IndexOf(String) compare by the current
    ''' culture, so results can vary with the user's locale.
    ''' </summary>
    Private Shared Function StartsWithText(value As String, prefix As String) As Boolean
      Return value.StartsWith(prefix)
    End Function
    ''' <summary>
    ''' Any key sharing the tail matches. For a removed key "Open", both "Menu.Open" and
    ''' "Menu.ReOpen" qualify, and RemoveMenuItem takes whichever comes first in the popup's tool
    ''' order.
    ''' </summary>
    Private Shared Function EndsWithText(value As String, suffix As String) As Boolean
      Return value.EndsWith(suffix)
    End Function
    ''' <summary>
    ''' Returns -1 when part does not occur; otherwise it returns the zero-based index of the first
    ''' occurrence.
    ''' </summary>
    Private Shared Function FindSubstringIndex(value As String, part As String) As Integer
      Return value.IndexOf(part)
    End Function
    Private Shared Function IsNullOrEmptyString(value As String) As Boolean
      Return String.IsNullOrEmpty(value)
    End Function
    ''' <summary>
    ''' Adjacent separators yield empty entries: "a,,b" split on ',' gives three parts, and the
    ''' middle one is empty.
    ''' </summary>
    Private Shared Function SplitByChars(value As String, separators As Char()) As String()
      Return value.Split(separators)
    End Function
    Private Shared Function GetNewLine() As String
      Return Environment.NewLine
    End Function
    ''' <summary>
    ''' FormatText and FormatStringWithArgs behave the same. Both throw FormatException when a
    ''' placeholder such as {2} has no matching argument.
    ''' </summary>
    Private Shared Function FormatText(format As String, ParamArray args As Object()) As String
      Return String.Format(format, args)
    End Function
    Private Shared Function FormatStringWithArgs(format As String, ParamArray args As Object()) As String
      Return String.Format(format, args)
    End Function
    ''' <summary>Breaks text into lines of at most width characters at spaces.</summary>
    Private Shared Function WrapMessageText(text As String, width As Integer) As String
      Dim result As New System.Text.StringBuilder(), line As Integer = 0
      ' Take width 10 and "aa bbb cccc dd". "aa" leaves line at 2, and "bbb" fits because 2+3+1=6,
      ' so line becomes 6. "cccc" would need 11, so a newline starts and line becomes 4. "dd" fits
      ' at 7, giving "aa bbb", a newline, then "cccc dd".
      For Each word As String In text.Split(" "c)
        ' A break is tested only once the line already holds text, so a word longer than width is
        ' never split; it stays whole, on its own line unless it comes first.
        If line > 0 AndAlso line + word.Length + 1 > width Then
          result.Append(Environment.NewLine) : line = 0
        ElseIf line > 0 Then
          result.Append(" "c) : line += 1
        End If
        result.Append(word) : line += word.Length
      Next
      Return result.ToString()
    End Function
    Private Shared Function CreateNewGuid() As Guid
      Return Guid.NewGuid()
    End Function
    ''' <summary>
    ''' Returns its argument unchanged. RebuildMruList and AddComboItem therefore store each ribbon
    ''' item's data object itself, and later Equals lookups compare against that object.
    ''' </summary>
    Private Shared Function GetObjectValueOrSelf(value As Object) As Object
      Return value
    End Function
    ''' <summary>
    ''' Unboxes a SizeF. A boxed value of any other type throws InvalidCastException.
    ''' </summary>
    Private Shared Function ToSizeF(value As Object) As SizeF
      Return CType(value, SizeF)
    End Function
    ''' <summary>
    ''' A Graphics made from a zero window handle measures against the screen, so results follow the
    ''' screen DPI. Using disposes it even though Return sits inside the block.
    ''' </summary>
    Private Shared Function MeasureTextSize(text As String, font As Font) As SizeF
      Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
        Return g.MeasureString(text, font)
      End Using
    End Function
    ''' <summary>
    ''' Math.Round with no mode rounds halves to even: 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private Shared Function RoundToWhole(value As Double) As Double
      Return Math.Round(value)
    End Function
    ''' <summary>
    ''' If with two operands returns the Name read at run time unless it is Nothing, in which case
    ''' it falls back to the default control font's family name. A fontData with no Name member
    ''' throws MissingMemberException.
    ''' </summary>
    Private Shared Function GetFontName(fontData As Object) As Object
      Return If(fontData.Name, Control.DefaultFont.FontFamily.Name)
    End Function
    Private Shared Function GetApplicationName() As String
      Return Belritro.simplebim.Developer.Core.Application.Name
    End Function
    Private Shared Function GetHelpResource() As Image
      Return Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.help
    End Function
    ''' <summary>
    ''' From here on, parameters typed Object make each member access late-bound. It resolves at run
    ''' time, and an object lacking that member throws MissingMemberException at the call rather
    ''' than failing at compile time.
    ''' </summary>
    Private Shared Function GuidCollectionContains(collection As Object, id As Guid) As Boolean
      Return collection.Contains(id)
    End Function
    ''' <summary>
    ''' These Count readers all do the same late-bound read and differ only in the name used at each
    ''' call site. The result is converted to Integer on return.
    ''' </summary>
    Private Shared Function GetGuidCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetCollectionCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetListItemCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetModuleInfoCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetModuleInfoListCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetDesktopModuleInfoCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetDesktopModuleInfoListCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetDravaRexequenceCount(collection As Object) As Integer
      Return collection.Count
    End Function
    Private Shared Function GetDedravaRexequenceCount(collection As Object) As Integer
      Return collection.Count
    End Function
    ''' <summary>
    ''' RemoveMenuItem uses GetToolsEnumerator, MoveNextItem and GetCurrentTool together as one
    ''' loop. Current is only valid after MoveNext has returned True.
    ''' </summary>
    Private Shared Function MoveNextItem(enumerator As Object) As Boolean
      Return enumerator.MoveNext()
    End Function
    Private Shared Function GetCurrentTool(enumerator As Object) As Object
      Return enumerator.Current
    End Function
    Private Shared Function GetToolsEnumerator(tools As Object) As Object
      Return tools.GetEnumerator()
    End Function
    Private Shared Sub ReportInfo(message As String)
      Belritro.simplebim.Developer.Core.Application.ReportInformation(message)
    End Sub
    Private Shared Sub ReportApplicationError(message As String, ex As Exception)
      Belritro.simplebim.Developer.Core.Application.ReportError(message, ex)
    End Sub

#End Region

#Region "Frame and configuration"

    ''' <summary>
    ''' The configuration accessors chain: GetFrameConfiguration first, then GetRibbonConfiguration
    ''' or GetLogConfiguration, then a flag reader such as IsRibbonEventLoggingEnabled.
    ''' </summary>
    Private Shared Function GetFrameConfiguration(frame As Object) As Object
      Return frame.Configuration
    End Function
    Private Shared Function GetRibbonConfiguration(configuration As Object) As Object
      Return configuration.Ribbon
    End Function
    Private Shared Function GetLogConfiguration(configuration As Object) As Object
      Return configuration.Log
    End Function
    ''' <summary>
    ''' The late-bound result is converted to Boolean on return. A value that cannot convert throws
    ''' InvalidCastException, and this holds for each Boolean reader here.
    ''' </summary>
    Private Shared Function IsRibbonEventLoggingEnabled(log As Object) As Boolean
      Return log.RibbonEvents
    End Function
    Private Shared Function IsFrameFixed(configuration As Object) As Boolean
      Return configuration.FixedFrame
    End Function
    Private Shared Function GetFrameDravaRexequences(configuration As Object) As Object
      Return configuration.DravaRexequences
    End Function
    Private Shared Function GetFrameDedravaRexequences(configuration As Object) As Object
      Return configuration.DedravaRexequences
    End Function
    Private Shared Function GetDefaultDravaRexequence(sequences As Object) As Object
      Return sequences.DefaultDravaRexequence
    End Function
    Private Shared Function GetRibbonApplicationMenu(ribbon As Object) As Object
      Return ribbon.ApplicationMenu
    End Function
    Private Shared Function GetAppMenuToolAreaLeft(menu As Object) As Object
      Return menu.ToolAreaLeft
    End Function
    Private Shared Function GetAppMenuToolAreaRight(menu As Object) As Object
      Return menu.ToolAreaRight
    End Function
    Private Shared Function GetAppMenuFooterToolbar(menu As Object) As Object
      Return menu.FooterToolbar
    End Function
    Private Shared Function GetTabItemToolbar(ribbon As Object) As Object
      Return ribbon.TabItemToolbar
    End Function
    Private Shared Function GetHelpMenu(ribbon As Object) As Object
      Return ribbon.HelpMenu
    End Function
    Private Shared Function GetHomeTab(ribbon As Object) As Object
      Return ribbon.HomeTab
    End Function
    ''' <summary>
    ''' Whatever the parameter name says, ProcessPanelUpdate passes the configuration's Ribbon
    ''' section here and to GetAutoselectContextTab, not the toolbar ribbon.
    ''' </summary>
    Private Shared Function GetUseHomeTab(ribbon As Object) As Boolean
      Return ribbon.UseHomeTab
    End Function
    Private Shared Function GetApplicationTabs(ribbon As Object) As Object
      Return ribbon.ApplicationTabs
    End Function
    Private Shared Function GetStartRibbonMinimized(ribbon As Object) As Boolean
      Return ribbon.StartRibbonMinimized
    End Function
    Private Shared Function GetAutoselectContextTab(ribbon As Object) As Boolean
      Return ribbon.AutoselectContextTab
    End Function
    Private Shared Function GetUseLargeModelViewButtons(ribbon As Object) As Boolean
      Return ribbon.UseLargeModelViewButtons
    End Function
    Private Shared Function GetRibbonTopModelViews(ribbon As Object) As Object
      Return ribbon.TopModelViews
    End Function
    Private Shared Function GetRibbonTopWorkspaces(ribbon As Object) As Object
      Return ribbon.TopWorkspaces
    End Function
    Private Shared Function GetRibbonOverride(ribbon As Object) As Object
      Return ribbon.Override
    End Function
    Private Shared Function GetHelpMenuImage(ribbonOverride As Object) As Image
      Return ribbonOverride.HelpMenuImage
    End Function
    ''' <summary>
    ''' Returns the frame's toolTipManager, not a ribbon. The cast throws InvalidCastException for a
    ''' frame that is not a DockFrame.
    ''' </summary>
    Private Shared Function GetDockFrameRibbon(frame As Object) As Object
      Return DirectCast(frame, DockFrame).toolTipManager
    End Function
    ''' <summary>
    ''' The manager argument here and in the two calls below is the value GetDockFrameRibbon
    ''' returns. Together they read, show and hide the tooltip of one control.
    ''' </summary>
    Private Shared Function GetToolTipInfo(toolTipManager As Object, control As Control) As Object
      Return toolTipManager.GetUltraToolTip(control)
    End Function
    Private Shared Sub ShowControlToolTip(toolTipManager As Object, control As Control)
      toolTipManager.ShowToolTip(control)
    End Sub
    Private Shared Sub HideControlToolTip(toolTipManager As Object)
      toolTipManager.HideToolTip()
    End Sub

#End Region

#Region "Modules and sequences"

    Private Shared Function GetModuleName(info As Object) As String
      Return info.Name
    End Function
    ''' <summary>
    ''' GetModuleKey uses this for model view modules and OnWorkspaceOpened uses it for the opened
    ''' workspace. The late-bound value is converted to Guid on return.
    ''' </summary>
    Private Shared Function GetModuleGuid(info As Object) As Guid
      Return info.Guid
    End Function
    Private Shared Function GetModuleDescription(info As Object) As String
      Return info.Description
    End Function
    Private Shared Function GetModuleImage(info As Object) As Image
      Return info.Image
    End Function
    Private Shared Function GetModuleConfiguration(info As Object) As Object
      Return info.Configuration
    End Function
    ''' <summary>
    ''' AndAlso short-circuits, so a Nothing configuration gives False without calling Contains.
    ''' </summary>
    Private Shared Function HasModuleSetting(configuration As Object, key As String) As Boolean
      Return configuration IsNot Nothing AndAlso configuration.Contains(key)
    End Function
    ''' <summary>
    ''' Palette modules go by this instance GUID rather than their module GUID, both in GetModuleKey
    ''' and when ApplyTabVisibility and ProcessPanelUpdate hide or select palette tabs.
    ''' </summary>
    Private Shared Function GetPaletteInstanceGuid(palette As Object) As Guid
      Return palette.InstanceGuid
    End Function
    Private Shared Function FindWorkspaceInfo(loader As Object, id As Guid) As Object
      Return loader.GetWorkspaceInfo(id)
    End Function
    Private Shared Function FindModelViewInfo(loader As Object, id As Guid) As Object
      Return loader.GetModelViewInfo(id)
    End Function
    Private Shared Function GetSequenceName(sequence As Object) As String
      Return sequence.Name
    End Function
    Private Shared Function GetSequenceGuid(sequence As Object) As Guid
      Return sequence.SequenceGuid
    End Function
    Private Shared Function GetSequenceDescription(sequence As Object) As String
      Return sequence.Description
    End Function
    Private Shared Function GetSequenceTooltip(sequence As Object) As String
      Return sequence.Tooltip
    End Function
    Private Shared Function GetSequenceImage(sequence As Object) As Image
      Return sequence.Image
    End Function
    ''' <summary>
    ''' Palette event arguments expose the module through a method, so the palette handlers reach it
    ''' through GetPaletteModule() and not through a property.
    ''' </summary>
    Private Shared Function GetWrappedValue(e As Object) As Object
      Return e.GetPaletteModule()
    End Function
    ''' <summary>
    ''' GetSource() is converted to PaletteActivationState on return. The palette handlers branch
    ''' only on its Activated and Deactivated values.
    ''' </summary>
    Private Shared Function GetActivationState(e As Object) As PaletteActivationState
      Return e.GetSource()
    End Function
    Private Shared Function GetOpenedWorkspace(e As Object) As Object
      Return e.Workspace
    End Function
    ''' <summary>
    ''' Throws InvalidCastException unless broker is a PaletteInstanceBroker.
    ''' </summary>
    Private Shared Function GetInnerObject(broker As Object) As Object
      Return DirectCast(broker, PaletteDocking.PaletteInstanceBroker).GetWorkspaceModule()
    End Function

#End Region

#Region "Ribbon model items (part 020)"

    ''' <summary>
    ''' Reads plain Key, with no ToolKey fallback. RemoveMenuItem matches popup tool keys against
    ''' this value.
    ''' </summary>
    Private Shared Function GetRibbonItemKey(item As Object) As String
      Return item.Key
    End Function
    ' The key the ribbon gave the tool (ToolKey); a tool not yet given one goes by its own key.
    Private Shared Function GetRibbonToolKey(tool As Object) As String
      Return If(tool.ToolKey, tool.Key)
    End Function
    ''' <summary>
    ''' After this call, GetRibbonToolKey returns the new key, so the handlers' dictionary lookups
    ''' follow it from then on.
    ''' </summary>
    Private Shared Sub SetRibbonToolKey(tool As Object, key As String)
      tool.ToolKey = key
    End Sub
    Private Shared Function GetToolCaption(tool As Object) As String
      Return tool.Caption
    End Function
    ''' <summary>
    ''' CreateButtonTool puts CaptionResolved on the tool instance but passes the raw Caption to
    ''' ApplyToolTip, so the two texts can differ.
    ''' </summary>
    Private Shared Function GetResolvedCaption(tool As Object) As String
      Return tool.CaptionResolved
    End Function
    Private Shared Function GetToolTipText(tool As Object) As String
      Return tool.ToolTipText
    End Function
    Private Shared Function GetToolDescription(tool As Object) As String
      Return tool.Description
    End Function
    Private Shared Function IsToolEnabled(tool As Object) As Boolean
      Return tool.Enabled
    End Function
    Private Shared Function GetBeginGroup(tool As Object) As Boolean
      Return tool.BeginGroup
    End Function
    ''' <summary>
    ''' CreateButtonTool and CreatePopupMenuTool test this for Nothing to choose between
    ''' image-and-text and text-only display, and to decide whether to set a ribbon size at all.
    ''' </summary>
    Private Shared Function GetButtonImage(button As Object) As Image
      Return button.Image
    End Function
    ''' <summary>
    ''' Converted to RibbonButtonSize on return. The create methods map Large to Large and Small to
    ''' Normal, and leave any other value at the default size.
    ''' </summary>
    Private Shared Function GetButtonSize(button As Object) As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButtonSize
      Return button.ButtonSize
    End Function
    Private Shared Function IsSplitButton(button As Object) As Boolean
      Return button.SplitButton
    End Function
    Private Shared Sub SetButtonSplit(button As Object, value As Boolean)
      button.SplitButton = value
    End Sub
    ''' <summary>
    ''' ConfigurePopupMenu sets the owner GUID on the button and AddMenuItem reads it back, so items
    ''' added later get the same owner as the first batch.
    ''' </summary>
    Private Shared Function GetButtonOwnerGuid(button As Object) As Guid
      Return button.OwnerGuid
    End Function
    Private Shared Sub SetButtonOwnerGuid(button As Object, value As Guid)
      button.OwnerGuid = value
    End Sub
    Private Shared Function HasButtonMenuItems(button As Object) As Boolean
      Return button.HasMenuItems
    End Function
    Private Shared Function GetButtonMenuItems(button As Object) As Object
      Return button.MenuItems
    End Function
    Private Shared Function HasSubMenuItems(item As Object) As Boolean
      Return item.HasMenuItems
    End Function
    Private Shared Function GetMenuSubItems(item As Object) As Object
      Return item.MenuItems
    End Function
    Private Shared Function IsMenuItemLabel(item As Object) As Boolean
      Return item.IsLabel
    End Function
    Private Shared Function GetMenuItemImage(item As Object) As Image
      Return item.Image
    End Function
    Private Shared Function ConvertMenuItemToButton(item As Object) As Object
      Return item.GetAsRibbonButton()
    End Function
    ''' <summary>
    ''' The added and removed event arguments both carry the item in Item, so the two readers do the
    ''' same read.
    ''' </summary>
    Private Shared Function GetAddedMenuItem(e As Object) As Object
      Return e.Item
    End Function
    Private Shared Function GetRemovedMenuItem(e As Object) As Object
      Return e.Item
    End Function
    ''' <summary>
    ''' Toggle buttons use the resolved caption as well, and SyncToggleButton writes it to the
    ''' tool's instance caption.
    ''' </summary>
    Private Shared Function GetToggleButtonCaption(button As Object) As String
      Return button.CaptionResolved
    End Function
    Private Shared Function GetToggleButtonImage(button As Object) As Image
      Return button.Image
    End Function
    Private Shared Function GetToggleButtonSize(button As Object) As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButtonSize
      Return button.ButtonSize
    End Function
    ''' <summary>
    ''' SyncToggleButton copies this onto the state button's Checked as its last step.
    ''' </summary>
    Private Shared Function IsToggleOn(button As Object) As Boolean
      Return button.IsOn
    End Function
    Private Shared Sub SetToggleOn(button As Object, value As Boolean)
      button.IsOn = value
    End Sub
    Private Shared Function IsCheckBoxChecked(checkBox As Object) As Boolean
      Return checkBox.Checked
    End Function
    Private Shared Sub SetCheckBoxChecked(checkBox As Object, value As Boolean)
      checkBox.Checked = value
    End Sub
    Private Shared Function GetTextBoxText(textBox As Object) As String
      Return textBox.Text
    End Function
    Private Shared Sub SetTextBoxText(textBox As Object, value As String)
      textBox.Text = value
    End Sub
    ''' <summary>
    ''' Returned as a String; SetTextBoxToolPasswordChar keeps only its first character.
    ''' </summary>
    Private Shared Function GetTextBoxPasswordChar(textBox As Object) As String
      Return textBox.PasswordChar
    End Function
    Private Shared Function GetTextBoxInitialWidth(textBox As Object) As Integer
      Return textBox.InitialWidth
    End Function
    Private Shared Function GetDropdownInitialWidth(list As Object) As Integer
      Return list.InitialWidth
    End Function
    Private Shared Function GetDropdownSelectedItem(list As Object) As Object
      Return list.SelectedItem
    End Function
    Private Shared Sub SetDropdownSelectedItem(list As Object, item As Object)
      list.SelectedItem = item
    End Sub
    Private Shared Function GetListEventItem(e As Object) As Object
      Return e.Item
    End Function
    ''' <summary>
    ''' Ribbon list items and value-list items both carry DataValue. FindValueListItem and
    ''' FindRibbonListItem match items with Equals on these values.
    ''' </summary>
    Private Shared Function GetRibbonListItemData(item As Object) As Object
      Return item.DataValue
    End Function
    Private Shared Function GetItemText(item As Object) As String
      Return item.DisplayText
    End Function
    Private Shared Function GetListItemText(item As Object) As String
      Return item.DisplayText
    End Function
    ''' <summary>
    ''' Returns False whenever a is Nothing, even when b is Nothing too. Otherwise a's own Equals
    ''' decides.
    ''' </summary>
    Private Shared Function IsListItemEqual(a As Object, b As Object) As Boolean
      Return a IsNot Nothing AndAlso a.Equals(b)
    End Function
    Private Shared Function GetMruScope(list As Object) As String
      Return list.Scope
    End Function
    Private Shared Sub AddMruListChangedHandler(list As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList, handler As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList.ListChangedEventHandler)
      AddHandler list.ListChanged, handler
    End Sub
    Private Shared Function GetProvidedRibbonTab(provider As Belritro.simplebim.Developer.Desktop.Ribbon.IWithRibbonTab) As Object
      Return provider.GetRibbonTab()
    End Function
    Private Shared Function GetRibbonTabGroups(tab As Object) As Object
      Return tab.Groups
    End Function
    Private Shared Function GetRibbonGroupCount(groups As Object) As Integer
      Return groups.Count
    End Function
    Private Shared Function GetGroupToolCollection(group As Object) As Object
      Return group.Tools
    End Function

#End Region

#Region "Toolbar tools (Infragistics)"

    ''' <summary>
    ''' SharedProps settings reach every instance of a tool key, while InstanceProps belong to one
    ''' placement. The create methods set image, style and enabled state on the first, and caption,
    ''' grouping and size on the second.
    ''' </summary>
    Private Shared Function GetSharedProps(tool As Object) As Object
      Return tool.SharedProps
    End Function
    Private Shared Function GetToolInstanceProps(tool As Object) As Object
      Return tool.InstanceProps
    End Function
    Private Shared Function GetSharedPropsEnabled(props As Object) As Boolean
      Return props.Enabled
    End Function
    Private Shared Sub SetSharedPropsEnabled(props As Object, value As Boolean)
      props.Enabled = value
    End Sub
    Private Shared Sub SetToolCaption(props As Object, caption As String)
      props.Caption = caption
    End Sub
    Private Shared Sub SetToolDisplayStyle(props As Object, style As ToolDisplayStyle)
      props.DisplayStyle = style
    End Sub
    Private Shared Sub SetToolTipTitle(props As Object, title As String)
      props.ToolTipTitle = title
    End Sub
    Private Shared Sub SetToolTipText(props As Object, text As String)
      props.ToolTipText = text
    End Sub
    Private Shared Sub SetMenuDescription(props As Object, text As String)
      props.DescriptionOnMenu = text
    End Sub
    ''' <summary>
    ''' Both tooltip fields go on SharedProps, so every placement of the tool shows the same
    ''' tooltip.
    ''' </summary>
    Private Shared Sub ApplyMenuToolTip(tool As Object, text As String, title As String)
      tool.SharedProps.ToolTipText = text
      tool.SharedProps.ToolTipTitle = title
    End Sub
    Private Shared Sub SetIsFirstInGroup(props As Object, value As Boolean)
      props.IsFirstInGroup = value
    End Sub
    Private Shared Sub SetPreferredRibbonSize(props As Object, size As RibbonToolSize)
      props.PreferredSizeOnRibbon = size
    End Sub
    Private Shared Sub SetToolWidth(props As Object, value As Integer)
      props.Width = value
    End Sub
    Private Shared Function GetSmallAppearances(props As Object) As Object
      Return props.AppearancesSmall
    End Function
    Private Shared Function GetLargeAppearances(props As Object) As Object
      Return props.AppearancesLarge
    End Function
    Private Shared Function GetToolAppearance(appearances As Object) As Object
      Return appearances.Appearance
    End Function
    Private Shared Function GetToolAppearanceOnMenu(appearances As Object) As Object
      Return appearances.AppearanceOnMenu
    End Function
    Private Shared Sub SetAppearanceImage(appearance As Object, image As Object)
      appearance.Image = image
    End Sub
    Private Shared Sub SetAppearanceImageVAlign(appearance As Object, value As VAlign)
      appearance.ImageVAlign = value
    End Sub
    Private Shared Function GetToolKey(tool As Object) As String
      Return tool.Key
    End Function
    ''' <summary>
    ''' Indexes the collection by key. CreateButtonTool uses this to fetch the instance it has just
    ''' added instead of using the value AddToolByKey returns.
    ''' </summary>
    Private Shared Function GetToolByKey(tools As Object, key As String) As Object
      Return tools(key)
    End Function
    Private Shared Function AddToolByKey(tools As Object, key As String) As Object
      Return tools.AddTool(key)
    End Function
    Private Shared Function InsertToolAt(tools As Object, index As Integer, key As String) As Object
      Return tools.InsertTool(index, key)
    End Function
    ''' <summary>
    ''' The create methods pass _hostControl here, which registers the tool in that collection
    ''' before any keyed instance of it is added.
    ''' </summary>
    Private Shared Sub AddRootTool(rootTools As Object, tool As Object)
      rootTools.Add(tool)
    End Sub
    Private Shared Sub RemoveTool(tools As Object, tool As Object)
      tools.Remove(tool)
    End Sub
    ''' <summary>
    ''' IndexOf gives -1 for a missing key, and RemoveToolAt skips negative indexes, so the pair
    ''' does nothing when the key is absent.
    ''' </summary>
    Private Shared Function FindToolIndex(tools As Object, key As String) As Integer
      Return tools.IndexOf(key)
    End Function
    Private Shared Sub RemoveToolAt(tools As Object, index As Integer)
      If index >= 0 Then tools.RemoveAt(index)
    End Sub
    Private Shared Function GetPopupMenuTools(menu As Object) As Object
      Return menu.Tools
    End Function
    Private Shared Function GetPopupMenuSettings(menu As Object) As Object
      Return menu.Settings
    End Function
    Private Shared Sub SetSettingsShowToolTips(settings As Object, value As DefaultableBoolean)
      settings.ShowToolTips = value
    End Sub
    Private Shared Sub SetMenuLabelDisplayStyle(settings As Object, value As LabelMenuDisplayStyle)
      settings.LabelDisplayStyle = value
    End Sub
    Private Shared Sub SetMenuSideStripVisible(settings As Object, value As DefaultableBoolean)
      settings.SideStripVisible = value
    End Sub
    Private Shared Sub SetDropDownArrowStyle(menu As Object, value As DropDownArrowStyle)
      menu.DropDownArrowStyle = value
    End Sub
    Private Shared Sub SetStateButtonMenuDisplayStyle(tool As Object, value As StateButtonMenuDisplayStyle)
      tool.MenuDisplayStyle = value
    End Sub
    Private Shared Sub SetStateButtonToolbarDisplayStyle(tool As Object, value As StateButtonToolbarDisplayStyle)
      tool.ToolbarDisplayStyle = value
    End Sub
    Private Shared Function IsStateButtonChecked(tool As Object) As Boolean
      Return tool.Checked
    End Function
    Private Shared Sub SetStateButtonChecked(tool As Object, value As Boolean)
      tool.Checked = value
    End Sub
    Private Shared Function GetComboBoxValueList(tool As Object) As Object
      Return tool.ValueList
    End Function
    Private Shared Sub SetComboBoxValueList(tool As Object, list As Object)
      tool.ValueList = list
    End Sub
    Private Shared Sub SetComboBoxDropDownStyle(tool As Object, value As Object)
      tool.DropDownStyle = value
    End Sub
    ''' <summary>
    ''' Selects by position, using the index of item in the combo's own value list; an item not in
    ''' that list gives -1. UpdateComboValue only passes items that FindValueListItem found there.
    ''' </summary>
    Private Shared Sub SetComboBoxSelectedItem(tool As Object, item As Object)
      tool.SelectedIndex = tool.ValueList.ValueListItems.IndexOf(item)
    End Sub
    Private Shared Function GetValueListItems(list As Object) As Object
      Return list.ValueListItems
    End Function
    Private Shared Sub AddValueListItem(items As Object, item As Object)
      items.Add(item)
    End Sub
    Private Shared Sub RemoveValueListItem(items As Object, item As Object)
      items.Remove(item)
    End Sub
    Private Shared Sub ClearValueListItems(items As Object)
      items.Clear()
    End Sub
    Private Shared Function GetValueListItemData(item As Object) As Object
      Return item.DataValue
    End Function
    Private Shared Function GetListItemValue(item As Object) As Object
      Return item.Value
    End Function
    Private Shared Sub SetListToolItemValue(item As Object, value As Object)
      item.Value = value
    End Sub
    Private Shared Function GetTextBoxToolText(tool As Object) As String
      Return tool.Text
    End Function
    Private Shared Sub SetTextBoxToolText(tool As Object, value As String)
      tool.Text = value
    End Sub
    ''' <summary>
    ''' Only the first character is used, so "*#" sets '*'. Nothing or an empty value leaves the
    ''' current character in place.
    ''' </summary>
    Private Shared Sub SetTextBoxToolPasswordChar(tool As Object, value As String)
      If Not String.IsNullOrEmpty(value) Then tool.PasswordChar = value(0)
    End Sub
    Private Shared Function GetListToolItems(tool As Object) As Object
      Return tool.ListToolItems
    End Function
    ''' <summary>
    ''' RebuildMruList passes a fresh GUID string as the key and the item's display text as the
    ''' text, then sets the value on the item returned here.
    ''' </summary>
    Private Shared Function AddListToolItem(items As Object, key As String, text As String) As Object
      Return items.Add(key, text)
    End Function
    Private Shared Sub ClearListToolItems(items As Object)
      items.Clear()
    End Sub
    Private Shared Sub SetListToolDisplayCheckmark(tool As Object, value As Boolean)
      tool.DisplayCheckmark = value
    End Sub

#End Region

#Region "Ribbon and menus (Infragistics)"

    Private Shared Function GetRibbonTabs(ribbon As Object) As Object
      Return ribbon.Tabs
    End Function
    ''' <summary>
    ''' ProcessPanelUpdate finds the home tab this way, using a resource string as the key.
    ''' </summary>
    Private Shared Function GetRibbonTabByKey(tabs As Object, key As String) As Object
      Return tabs(key)
    End Function
    Private Shared Function AddRibbonTab(tabs As Object, key As String) As Object
      Return tabs.Add(key)
    End Function
    Private Shared Function GetRibbonTabVisible(tab As Object) As Boolean
      Return tab.Visible
    End Function
    Private Shared Sub SetRibbonTabVisible(tab As Object, value As Boolean)
      tab.Visible = value
    End Sub
    Private Shared Function GetRibbonTabCaption(tab As Object) As String
      Return tab.Caption
    End Function
    Private Shared Sub SetRibbonTabCaption(tab As Object, caption As String)
      tab.Caption = caption
    End Sub
    Private Shared Sub SetTabContextualGroup(tab As Object, group As Object)
      tab.ContextualTabGroup = group
    End Sub
    Private Shared Sub SetSelectedRibbonTab(ribbon As Object, tab As Object)
      ribbon.SelectedTab = tab
    End Sub
    ' TryShowTab/TryHideTab read and set the tab's own visibility.
    Private Shared Function GetRibbonTabElement(tab As Object) As Object
      Return tab
    End Function
    Private Shared Function IsElementEnabled(element As Object) As Boolean
      Return element.Visible
    End Function
    Private Shared Sub SetElementEnabled(element As Object, value As Boolean)
      element.Visible = value
    End Sub
    ''' <summary>
    ''' A tab without a contextual group gives an empty caption instead of throwing
    ''' NullReferenceException.
    ''' </summary>
    Private Shared Function GetContextualGroupCaption(group As Object) As String
      Return If(group Is Nothing, "", group.Caption)
    End Function
    ''' <summary>
    ''' ProcessPanelUpdate selects this tab for the host stored in _tabsById under the active id.
    ''' </summary>
    Private Shared Function GetWrappedObject(host As RibbonTabs.RibbonTabHost) As Infragistics.Win.UltraWinToolbars.RibbonTab
      Return host.Tab
    End Function
    Private Shared Function ReadWrappedValue(host As RibbonTabs.RibbonTabHost) As Object
      Return host.TabOwner
    End Function
    Private Shared Function GetToolAreaLeft(menu As Object) As Object
      Return menu.ToolAreaLeft
    End Function
    Private Shared Function GetToolAreaRight(menu As Object) As Object
      Return menu.ToolAreaRight
    End Function
    Private Shared Function GetFooterToolbar(menu As Object) As Object
      Return menu.FooterToolbar
    End Function
    Private Shared Function GetApplicationMenuTools(area As Object) As Object
      Return area.NonInheritedTools
    End Function
    Private Shared Function GetBaseTools(toolbar As Object) As Object
      Return toolbar.NonInheritedTools
    End Function
    Private Shared Function GetApplicationMenuSettings(area As Object) As Object
      Return area.Settings
    End Function
    Private Shared Sub SetLabelDisplayStyle(settings As Object, value As LabelMenuDisplayStyle)
      settings.LabelDisplayStyle = value
    End Sub
    Private Shared Sub SetShowIconArea(settings As Object, value As DefaultableBoolean)
      settings.ShowIconArea = value
    End Sub
    Private Shared Sub SetShowToolTips(manager As Object, value As Boolean)
      manager.ShowToolTips = value
    End Sub
    Private Shared Sub EndToolbarsUpdate(manager As Object, refresh As Boolean)
      manager.EndUpdate(refresh)
    End Sub
    Private Shared Function GetDockHeight(manager As Object, position As DockedPosition) As Integer
      Return manager.GetDockHeight(position)
    End Function

#End Region

  End Class
End Namespace

Namespace Global.Belritro.Simplebim.Developer.Desktop.Resources
  ''' <summary>Hidden-string stand-ins (BUILD.md) for the two ribbon log prefixes.</summary>
  Friend Module ResourceIDs
    ''' <summary>
    ''' The number is written as eight uppercase hex digits in the first group of a GUID-shaped
    ''' string, with the other groups zero; 893 gives "0000037D-0000-0000-0000-000000000000".
    ''' </summary>
    Friend ReadOnly ID00893 As String = String.Format("{0:X8}-0000-0000-0000-000000000000", 893)
    ''' <summary>
    ''' ReadOnly module fields are computed once, when the module first initializes, so both values
    ''' stay fixed for the run and differ only in their first group.
    ''' </summary>
    Friend ReadOnly ID00894 As String = String.Format("{0:X8}-0000-0000-0000-000000000000", 894)
  End Module
End Namespace
