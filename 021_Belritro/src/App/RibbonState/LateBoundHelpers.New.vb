' The constructor LateBoundHelpers lacks, in the form its callers use (DockFrame.Load.Repeat.vb: frame, toolbars
' manager, frame configuration, module loader); it keeps them, creates the tool dictionaries and
' builds the ribbon from the frame configuration.
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinToolbars
Imports RibbonTabs

Namespace App.RibbonState
  Partial Friend Class LateBoundHelpers
    Friend Sub New(frame As DockFrame, toolbarsManager As UltraToolbarsManager, configuration As FrameConfiguration, moduleLoader As Object)
      ' The frame is kept as an Object; the recent-file and tooltip helpers pass it to
      ' LoadFrameDocument, RefreshFrame and GetDockFrameRibbon.
      _mruControl = frame
      _hostControl = toolbarsManager.Tools
      _primaryTools = toolbarsManager.Ribbon.ApplicationMenu
      _captionSource = toolbarsManager.Ribbon.TabItemToolbar
      _toolbar = toolbarsManager
      ' CreateRibbonTab adds tabs to this ribbon under the id text, and TryShowTab and TryHideTab
      ' look tabs up in it by key.
      _ribbon = toolbarsManager.Ribbon
      _frameConfiguration = configuration
      _moduleLoader = moduleLoader
      ' Keyed by module or instance id; CreateRibbonTab adds an entry only after a tab is fully
      ' built.
      _tabsById = New Dictionary(Of Guid, RibbonTabHost)()
      _toggleButtons = New Dictionary(Of String, RibbonToggleButton)()
      _checkBoxes = New Dictionary(Of String, RibbonCheckBox)()
      _dropDownLists = New Dictionary(Of String, RibbonDropdownList)()
      _textBoxes = New Dictionary(Of String, RibbonTextBox)()
      ' PopulateRibbonTools fills this and _mruLists under the same key, so the two stay in step.
      _listTools = New Dictionary(Of String, ListTool)()
      _buttonsByName = New Dictionary(Of String, StateButtonTool)()
      _checkBoxTools = New Dictionary(Of String, StateButtonTool)()
      _comboBoxTools = New Dictionary(Of String, ComboBoxTool)()
      _textBoxTools = New Dictionary(Of String, TextBoxTool)()
      _options = New Dictionary(Of String, RibbonOption)()
      _checkButtonTools = New Dictionary(Of String, StateButtonTool)()
      _commandsDictionary = New Dictionary(Of String, ButtonTool)()
      _ribbonButtons = New Dictionary(Of String, RibbonButton)()
      _ribbonMenuButtons = New Dictionary(Of String, RibbonButton)()
      _popupMenuTools = New Dictionary(Of String, PopupMenuTool)()
      _paletteButtonTools = New Dictionary(Of String, ButtonTool)()
      _mruLists = New Dictionary(Of String, RibbonMruList)()
      ' Runs last, so every field and dictionary it may touch already exists.
      BuildRibbon()
    End Sub
  End Class
End Namespace
