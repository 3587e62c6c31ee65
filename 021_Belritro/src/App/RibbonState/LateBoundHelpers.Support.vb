' Supports the ribbon-state helper. It sorts module and sequence collections by name into
' read-only lists, and builds ribbon button tools (caption, menu text, tooltip and images) that it
' registers on `_hostControl`. It also parses prefixed GUID paths, maps ribbon contexts to
' contextual tab groups, and clears references at teardown. `_currentModelId` is shared by the
' identifier accessors and the broker event handlers. The `_frameConfiguration` field decides
' whether identifier changes are logged.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.Runtime.Loader
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Infragistics.Win.UltraWinToolbars
Imports PaletteDocking
Imports ResourceStrings

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

#Region "Properties"

  Public Function GetIdentifier() As Guid
    Return _currentModelId
  End Function

  ''' <summary>
  ''' Every assignment goes through `NotifyIfEnabled`, so a change of model identifier is logged
  ''' whenever ribbon event logging is on.
  ''' </summary>
  Public Sub SetIdentifier(value As Guid)
    _currentModelId = value
    NotifyIfEnabled(ConcatStrings(StringTable.GetString(35382), value.ToString))
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Builds a new list rather than sorting the source. Modules flagged by `IsExcludedModule` are
  ''' dropped, the rest are ordered by name, and the list is returned read-only. An empty input
  ''' gives an empty collection.
  ''' </summary>
  Private Function GetSortedCoreModules(modules As IEnumerable(Of ModuleInfo)) As ReadOnlyCollection(Of ModuleInfo)
    Dim result As New List(Of ModuleInfo)
    For Each m As ModuleInfo In modules
      If Not IsExcludedModule(m) Then
        result.Add(m)
      End If
    Next
    result.Sort(AddressOf CompareModuleInfos)
    Return result.AsReadOnly
  End Function

  ''' <summary>
  ''' Applies the same exclusion and name ordering as `GetSortedCoreModules`, to the desktop
  ''' loader's module type.
  ''' </summary>
  Private Function GetSortedDesktopModules(modules As IEnumerable(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo)) As ReadOnlyCollection(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo)
    Dim result As New List(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo)
    For Each m As Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo In modules
      If Not IsExcludedModule(m) Then
        result.Add(m)
      End If
    Next
    result.Sort(AddressOf CompareModuleInfos)
    Return result.AsReadOnly
  End Function

  ''' <summary>
  ''' Takes `Object` parameters so one comparer serves both module types. The order is whatever
  ''' `CompareStrings` gives for the two module names.
  ''' </summary>
  Private Shared Function CompareModuleInfos(ByVal x As Object, ByVal y As Object) As Integer
    Return CompareStrings(GetModuleName(x), GetModuleName(y))
  End Function

  ''' <summary>
  ''' Copies every sequence without filtering, then sorts by sequence name. The source collection is
  ''' left unchanged.
  ''' </summary>
  Private Function GetSortedDravaRexequences(serializations As DravaRexequenceCollection) As ReadOnlyCollection(Of DravaRexequence)
    Dim result As New List(Of DravaRexequence)
    For Each v As DravaRexequence In serializations
      result.Add(v)
    Next
    result.Sort(AddressOf CompareDravaRexequences)
    Return result.AsReadOnly
  End Function

  Private Shared Function CompareDravaRexequences(x As Object, y As Object) As Integer
    Return CompareStrings(GetSequenceName(x), GetSequenceName(y))
  End Function

  Private Function GetSortedDedravaRexequences(serializations As DedravaRexequenceCollection) As ReadOnlyCollection(Of DedravaRexequence)
    Dim result As New List(Of DedravaRexequence)
    For Each v As DedravaRexequence In serializations
      result.Add(v)
    Next
    result.Sort(AddressOf CompareDedravaRexequences)
    Return result.AsReadOnly
  End Function

  Private Shared Function CompareDedravaRexequences(x As Object, y As Object) As Integer
    Return CompareStrings(GetSequenceName(x), GetSequenceName(y))
  End Function

  ''' <summary>
  ''' Fills a localized template with the name, the GUID text and the description, in that order.
  ''' </summary>
  Private Function FormatLocalizedGuid(ByVal name As String, ByVal identifier As Guid, ByVal description As String) As String
    Return FormatText(StringTable.GetString(35260), name, identifier.ToString, description)
  End Function

  Private Function CreateModuleButton(key As String, info As Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo) As ButtonTool
    ' The module description is passed as both the menu-text source and the tooltip text.
    Return CreateToolButton(key, GetModuleName(info), GetModuleDescription(info), GetModuleDescription(info), GetModuleImage(info))
  End Function

  ''' <summary>
  ''' Creates a button and sets its caption. Menu text is set only when `toolTipText` is non-empty,
  ''' after `BuildDisplayText` has rewritten it. The tooltip comes from `description`, and one image
  ''' is used for both small and large appearances. The tool is registered as a root tool on
  ''' `_hostControl` before it is returned, so `_hostControl` must be set when this runs.
  ''' </summary>
  Private Function CreateToolButton(key As String, title As String, toolTipText As String, description As String, image As Image) As ButtonTool

    Dim btn As New ButtonTool(key)
    Dim tbs As SharedProps = GetSharedProps(btn)

    SetToolCaption(tbs, title)

    If Not IsNullOrEmptyString(toolTipText) Then
      ApplyToolText(btn, BuildDisplayText(toolTipText))
    End If

    ApplyToolTip(btn, description, title)
    SetAppearanceImage(GetToolAppearance(GetSmallAppearances(tbs)), image)
    SetAppearanceImage(GetToolAppearance(GetLargeAppearances(tbs)), image)
    tbs = Nothing

    AddRootTool(_hostControl, btn)

    Return btn

  End Function

  ''' <summary>
  ''' Applies five replacements in a fixed order. Each works on the previous result, so text
  ''' produced by an earlier replacement can be matched again by a later one.
  ''' </summary>
  Private Function BuildDisplayText(ByVal value As String) As String

    Dim result As String

    result = ReplaceText(value, StringTable.GetString(35282), StringTable.GetString(35288))
    result = ReplaceText(result, StringTable.GetString(35302), StringTable.GetString(35308))
    result = ReplaceText(result, StringTable.GetString(35324), StringTable.GetString(35330))
    result = ReplaceText(result, StringTable.GetString(35346), StringTable.GetString(35352))
    result = ReplaceText(result, StringTable.GetString(35364), StringTable.GetString(35370))

    Return result

  End Function

  ''' <summary>
  ''' Removes by the index that `FindToolIndex` returns for the key.
  ''' </summary>
  Private Sub RemoveToolNamed(tools As ToolsCollection, key As String)
    RemoveToolAt(tools, FindToolIndex(tools, key))
  End Sub

  ''' <summary>
  ''' Strips the prefix, then parses a 36-character GUID. For example, with a 5-character prefix, a
  ''' 41-character value leaves exactly 36 characters: the GUID is parsed and `arguments` becomes
  ''' empty. A 50-character value leaves 45: the first 36 are parsed and the last 9 become
  ''' `arguments`. When it returns `False`, neither ByRef output is assigned.
  ''' </summary>
  Private Function TryParseGuidPath(ByVal value As String, ByVal prefix As String, ByRef identifier As Guid, ByRef arguments As String) As Boolean

    Dim parsed As Guid

    If StartsWithText(value, prefix) Then
      value = RemoveSubstring(value, 0, GetStringLength(prefix))
      If GetStringLength(value) = 36 Then
        If Belritro.simplebim.Developer.Core.Application.TryGetGuid(value, parsed) Then
          identifier = parsed
          arguments = ""
          Return True
        Else
          Return False
        End If
      ElseIf GetStringLength(value) > 36 Then
        If Belritro.simplebim.Developer.Core.Application.TryGetGuid(GetSubstring(value, 0, 36), parsed) Then
          identifier = parsed
          arguments = GetStringSuffix(value, 36)
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Any context other than the four listed returns `Nothing`, so callers must handle a missing
  ''' group.
  ''' </summary>
  Private Function GetContextualTabGroup(value As RibbonContext) As ContextualTabGroup
    Select Case value
      Case RibbonContext.Palette
        Return Me.PaletteTabGroup
      Case RibbonContext.Canvas
        Return Me.CanvasTabGroup
      Case RibbonContext.Workspace
        Return Me.WorkspaceTabGroup
      Case RibbonContext.ModelView
        Return Me.ViewTabGroup
      Case Else
        Return Nothing
    End Select

  End Function

  Private Sub NotifyIfEnabled(message As String)
    ' The logging switch is read from the frame configuration on every call, not cached.
    If IsRibbonEventLoggingEnabled(GetLogConfiguration(_frameConfiguration)) Then
      ReportInfo(message)
    End If
  End Sub

  ''' <summary>
  ''' Does nothing when `text` is `Nothing`. Text with the first marker but not the second is split
  ''' on backslashes: part 1 becomes the tooltip title and part 2 the body, which assumes at least
  ''' three parts. Text with both markers uses the passed title and the text after its first two
  ''' characters as the body. In both marker cases the body is wrapped at 60 characters and its
  ''' newlines are replaced. Unmarked text is just wrapped, with no title set.
  ''' </summary>
  Private Sub ApplyToolTip(tool As ToolBase, text As String, title As String)

    Dim toolTipText As String
    Dim parts As String()

    If text IsNot Nothing Then
      If StartsWithText(text, StringTable.GetString(35432)) Then
        If StartsWithText(text, StringTable.GetString(35438)) Then
          SetToolTipTitle(GetSharedProps(tool), title)
          toolTipText = WrapMessageText(GetStringSuffix(text, 2), 60)
        Else
          parts = SplitByChars(text, New Char() {"\"c})
          SetToolTipTitle(GetSharedProps(tool), parts(1))
          toolTipText = WrapMessageText(parts(2), 60)
        End If
        toolTipText = ReplaceText(toolTipText, GetNewLine(), StringTable.GetString(35446))
        SetToolTipText(GetSharedProps(tool), toolTipText)
      Else
        SetToolTipText(GetSharedProps(tool), WrapMessageText(text, 60))
      End If
    End If

  End Sub

  ''' <summary>
  ''' Text shorter than 80 characters is used unchanged. Longer text is rewritten by two
  ''' replacements and, if a marker is present, cut at that marker's position in the original text.
  ''' If the result is still over 80, it becomes the first 77 characters of the original text plus a
  ''' suffix. For example, a 120-character text still 120 after the edits ends up as 77 characters
  ''' plus the suffix.
  ''' </summary>
  Private Sub ApplyToolText(tool As ToolBase, text As String)

    Dim maxLength As Integer
    Dim description As String

    maxLength = 80

    If text IsNot Nothing Then
      If GetStringLength(text) < maxLength Then
        description = text
      Else
        description = ReplaceText(text, StringTable.GetString(35460), StringTable.GetString(35472))
        If FindSubstringIndex(text, StringTable.GetString(35484)) > -1 Then
          description = GetSubstring(description, 0, FindSubstringIndex(text, StringTable.GetString(35492)))
        End If
        description = ReplaceText(description, StringTable.GetString(35500), StringTable.GetString(35512))
        If GetStringLength(description) > maxLength Then
          description = ConcatStrings(GetSubstring(text, 0, maxLength - 3), StringTable.GetString(35524))
        End If
      End If
      SetMenuDescription(GetSharedProps(tool), description)
    End If

  End Sub

  ''' <summary>
  ''' A module counts as excluded when its configuration contains one specific setting.
  ''' </summary>
  Private Function IsExcludedModule(info As ModuleInfo) As Boolean
    Return HasModuleSetting(GetModuleConfiguration(info), StringTable.GetString(35534))
  End Function

  ''' <summary>
  ''' Drops every reference the helper holds, including the tab groups and tool lookup tables. The
  ''' workspace manager and toolbar are cleared through their setters. After this, methods that use
  ''' `_hostControl` or `_frameConfiguration` have nothing to work with.
  ''' </summary>
  Friend Sub ReleaseReferences()
    _mruControl = Nothing
    _frameConfiguration = Nothing
    _moduleLoader = Nothing
    SetWorkspaceManager(Nothing)
    SetToolbar(Nothing)
    _ribbon = Nothing
    _hostControl = Nothing
    _primaryTools = Nothing
    _captionSource = Nothing
    ViewTabGroup = Nothing
    WorkspaceTabGroup = Nothing
    CanvasTabGroup = Nothing
    PaletteTabGroup = Nothing
    _tabsById = Nothing
    _menuTools = Nothing
    _ribbonButtons = Nothing
    _buttonsByName = Nothing
    _toggleButtons = Nothing
    _checkBoxes = Nothing
    _checkBoxTools = Nothing
    _mruLists = Nothing
    _listTools = Nothing
    _dropDownLists = Nothing
    _comboBoxTools = Nothing
    _textBoxes = Nothing
    _textBoxTools = Nothing
    _ribbonMenuButtons = Nothing
    _popupMenuTools = Nothing
    _options = Nothing
    _checkButtonTools = Nothing
    _stateButtonTools = Nothing
    _lastTool = Nothing
    _resolvedPanel = Nothing
    _resolvedGroup = Nothing
    _footerHandle = Nothing
    _headerHandle = Nothing
    _toolStates = Nothing
    _galleryTools = Nothing
  End Sub

#End Region

#Region "Event Handlers"

  Private Sub ForwardChange(sender As PaletteInstanceBroker, e As EventArgs)
    ' Hides the contextual tab belonging to the module that the sending broker wraps.
    HideContextualTab(GetModuleGuid(GetInnerObject(sender)))
  End Sub

  ''' <summary>
  ''' Resets both identifiers. The model identifier is reset through `SetIdentifier`, so the reset
  ''' is also logged when logging is on.
  ''' </summary>
  Private Sub ClearIdentifier(sender As PaletteInstanceBroker, e As EventArgs)
    _activeId = Guid.Empty
    SetIdentifier(Guid.Empty)
  End Sub

#End Region

End Class
End Namespace
