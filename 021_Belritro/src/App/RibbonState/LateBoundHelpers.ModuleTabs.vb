' Creates and registers ribbon tabs for palette, canvas, model-view and workspace modules. Each
' Ensure method skips modules that have no ribbon tab provider or whose id already has an entry in
' _tabsById. Otherwise it calls CreateRibbonTab, which builds the tab, pads its caption to be
' wider than its contextual group caption, optionally fills in the module's tools, and stores a
' RibbonTabHost under the id. PopulateRibbonTools keys each ribbon tool and registers MRU lists in
' _mruLists and _listTools. _activeId records the canvas tab shown by EnsureCanvasTab, so the next
' call can hide it first.
Imports System.Reflection.Assembly
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports RibbonTabs
Imports UltraRibbonTab = Infragistics.Win.UltraWinToolbars.RibbonTab
Imports ModuleRibbonTab = Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab
Imports Point = System.Drawing.Point
Imports SizeF = System.Drawing.SizeF

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

    ' Ribbon tab map: instance id <> ribbon tab host
    Private _listTools As Dictionary(Of String, ListTool)
    ''' <summary>
    ''' Id of the canvas tab shown by the last successful EnsureCanvasTab call; Guid.Empty when none
    ''' is active.
    ''' </summary>
    Private _activeId As Guid

    Friend Sub EnsurePaletteTab(paletteModule As IPaletteModule)
        ' Do not create tab for unknown palettes
        If TypeOf paletteModule Is IWithRibbonTab = False Then Exit Sub

        Dim id As Guid
        Dim tab As UltraRibbonTab, name As String
        If Not _tabsById.ContainsKey(GetPaletteInstanceGuid(paletteModule)) Then
            ' Add new palette ribbon tab
            name = GetModuleName(paletteModule)
            id = GetPaletteInstanceGuid(paletteModule)
            tab = CreateRibbonTab(name, id, TryCast(paletteModule, IWithRibbonTab), RibbonContext.Palette, True)
            If tab IsNot Nothing Then
                ' CreateRibbonTab has just stored the host under id, so this lookup finds it;
                ' palette tabs start hidden, while canvas tabs are shown.
                SetRibbonTabVisible(GetWrappedObject(_tabsById(id)), False)
                NotifyIfEnabled(ConcatStrings(ResourceStrings.StringTable.GetString(34106), GetModuleName(paletteModule)))
            End If
        End If
    End Sub

    Friend Sub EnsureCanvasTab(paletteModule As IPaletteModule)
        Dim id As Guid
        Dim tab As UltraRibbonTab, name As String

        ' Runs before the provider check, so switching to a canvas without a ribbon tab still
        ' hides the previous tab and clears _activeId.
        If Not _activeId.Equals(Guid.Empty) Then
            HideContextualTab(_activeId)
            _activeId = Guid.Empty
        End If

        ' Do not create tab for unknown palettes
        If TypeOf paletteModule Is IWithRibbonTab = False Then Exit Sub

        If Not _tabsById.ContainsKey(GetPaletteInstanceGuid(paletteModule)) Then
            ' Add new palette ribbon tab
            name = GetModuleName(paletteModule)
            id = GetPaletteInstanceGuid(paletteModule)
            tab = CreateRibbonTab(name, id, TryCast(paletteModule, IWithRibbonTab), RibbonContext.Canvas, True)
            ' Only a newly created canvas tab becomes active and is shown; if the id already has a
            ' tab, _activeId stays Guid.Empty after the reset above.
            If tab IsNot Nothing Then
                _activeId = id
                NotifyIfEnabled(ConcatStrings(ResourceStrings.StringTable.GetString(34166), GetModuleName(paletteModule)))
                ShowRibbonTab(_activeId, False)
            End If
        End If
    End Sub

    Friend Sub EnsureModelViewTab(name As String, id As Guid, ribbonTabProvider As IWithRibbonTab)
        Dim tab As UltraRibbonTab
        If ribbonTabProvider Is Nothing Then Exit Sub
        ' Existing ids are skipped because CreateRibbonTab stores the host with Dictionary.Add,
        ' which throws on a duplicate key.
        If Not _tabsById.ContainsKey(id) Then
            ' Add new model view ribbon tab
            tab = CreateRibbonTab(name, id, ribbonTabProvider, RibbonContext.ModelView, True)
            If tab IsNot Nothing Then NotifyIfEnabled(ConcatStrings(ResourceStrings.StringTable.GetString(34224), name))
        End If
    End Sub

    ''' <summary>
    ''' Returns True if a new workspace ribbon tab is created for the module.
    ''' </summary>
    Friend Function TryEnsureWorkspaceTab(workspaceModule As IWorkspaceModule) As Boolean
        Dim id As Guid, name As String, ribbonTabProvider As IWithRibbonTab

        ' False covers three cases: the module has no ribbon tab provider, its id already has a
        ' tab, or CreateRibbonTab returns Nothing because the provided tab is missing or has no
        ' groups.
        If TypeOf workspaceModule Is IWithRibbonTab AndAlso Not _tabsById.ContainsKey(GetModuleGuid(workspaceModule)) Then
            ' Add new workspace ribbon tab
            name = GetModuleName(workspaceModule)
            id = GetModuleGuid(workspaceModule)
            ribbonTabProvider = TryCast(workspaceModule, IWithRibbonTab)
            Dim tab As UltraRibbonTab = CreateRibbonTab(name, id, ribbonTabProvider, RibbonContext.Workspace, True)
            If tab IsNot Nothing Then
                NotifyIfEnabled(ConcatStrings(ResourceStrings.StringTable.GetString(34288), GetModuleName(workspaceModule)))
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    Private Sub PopulateRibbonTools(ribbonTools As RibbonToolCollection, tools As ToolsCollection)
        Dim mruList As RibbonMruList
        Dim listTool As ListTool
        Dim buttonId As Guid

        ' Each tool's key is first set from its item key; buttons are then configured, and MRU
        ' lists are rekeyed and registered.
        For Each tool As RibbonToolBase In ribbonTools
            SetRibbonToolKey(tool, GetRibbonItemKey(tool))

            If TypeOf tool Is RibbonButton Then
                ConfigureButton(DirectCast(tool, RibbonButton), tools, GetRibbonItemKey(tool), buttonId)

            ElseIf TypeOf tool Is RibbonMruList Then
                mruList = DirectCast(tool, RibbonMruList)

                ' A key that differs from resource 34352 is kept; a matching key is replaced by
                ' resource 34380 formatted with the item key and the list's MRU scope.
                If CompareStrings(GetRibbonItemKey(mruList), ResourceStrings.StringTable.GetString(34352), False) <> 0 Then
                    SetRibbonToolKey(mruList, GetRibbonItemKey(tool))
                Else
                    SetRibbonToolKey(mruList, FormatStringWithArgs(ResourceStrings.StringTable.GetString(34380), GetRibbonItemKey(tool), GetMruScope(mruList)))
                End If

                listTool = BuildMruList(mruList, tools, GetRibbonToolKey(mruList))
                ' Both dictionaries use Add, so two MRU lists that end up with the same key throw
                ' here; RebuildMruList is subscribed to each list's changes.
                _mruLists.Add(GetRibbonToolKey(mruList), mruList)
                _listTools.Add(GetRibbonToolKey(mruList), listTool)
                AddMruListChangedHandler(mruList, New RibbonMruList.ListChangedEventHandler(AddressOf RebuildMruList))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Create new ribbon tab
    ''' </summary>
    Private Function CreateRibbonTab(name As String, id As Guid, ribbonTabProvider As IWithRibbonTab, context As RibbonContext, syncTools As Boolean) As UltraRibbonTab
        Dim contextGroup As ContextualTabGroup = Nothing
        Dim host As RibbonTabHost
        Dim groupWidth, nameWidth As Integer
        Dim captionFont As Font
        Dim padded As Boolean
        Dim textSize As SizeF
        Dim tab As UltraRibbonTab
        Dim providedTab As ModuleRibbonTab
        Dim appearance As AppearanceData

        appearance = Nothing

        ' Get ribbon tab provided by the module
        providedTab = DirectCast(GetProvidedRibbonTab(ribbonTabProvider), ModuleRibbonTab)
        ' Returning Nothing here leaves both the ribbon and _tabsById unchanged, so a later Ensure
        ' call can try again.
        If providedTab Is Nothing Then Return Nothing
        If GetRibbonGroupCount(GetRibbonTabGroups(providedTab)) = 0 Then Return Nothing

        contextGroup = GetContextualTabGroup(context)
        ' The ribbon tab key is the id string, the same id that keys _tabsById.
        tab = DirectCast(AddRibbonTab(GetRibbonTabs(_ribbon), id.ToString()), UltraRibbonTab)

        tab.ResolveTabItemAppearance(appearance)
        ' A 10-point regular font in the tab's resolved font family, used only for measuring and
        ' disposed after the padding loop.
        captionFont = New Font(DirectCast(GetFontName(appearance.FontData), String), 10, FontStyle.Regular)

        textSize = ToSizeF(MeasureTextSize(GetContextualGroupCaption(contextGroup), captionFont))
        groupWidth = CInt(RoundToWhole(textSize.Width))

        textSize = ToSizeF(MeasureTextSize(name, captionFont))
        nameWidth = CInt(RoundToWhole(textSize.Width))

        ' Widen the tab caption until it is wider than the contextual group caption
        Do While groupWidth >= nameWidth
            ' Example: if the group caption measures 80 px and the name 50 px, each pass appends
            ' resource 34396 and measures the name with resource 34402 added, stopping once the
            ' width exceeds 80. The 34402 text is measured but not kept.
            padded = True
            name = ConcatStrings(name, ResourceStrings.StringTable.GetString(34396))
            textSize = ToSizeF(MeasureTextSize(ConcatStrings(name, ResourceStrings.StringTable.GetString(34402)), captionFont))
            nameWidth = CInt(RoundToWhole(textSize.Width))
        Loop
        captionFont.Dispose()
        ' Only padded captions get the 34408 suffix; a name that is already wider than the group
        ' caption is used unchanged.
        If padded Then
            name = ConcatStrings(name, ResourceStrings.StringTable.GetString(34408))
        End If

        SetRibbonTabCaption(tab, name)
        SetTabContextualGroup(tab, contextGroup)

        ' With syncTools False the tab is registered but left without tools; every call in this
        ' class passes True.
        If syncTools Then
            BuildRibbonTab(providedTab, tab, id)
        End If

        host = New RibbonTabHost(tab, context, ribbonTabProvider)
        ' The host is stored last, after the tab is on the ribbon; Add throws if the id is already
        ' present, which is why callers check ContainsKey first.
        _tabsById.Add(id, host)

        Return tab
    End Function

    Private Sub RegisterRibbonTab(sourceTab As ModuleRibbonTab, targetTab As UltraRibbonTab)
        ' Builds tools into an existing tab using Guid.Empty as the id, without setting a caption
        ' or contextual group and without adding a _tabsById entry.
        BuildRibbonTab(sourceTab, targetTab, Guid.Empty)
    End Sub
End Class
End Namespace
