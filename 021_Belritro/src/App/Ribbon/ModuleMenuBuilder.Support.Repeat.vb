' Keeps a module ribbon in step with workspace and palette events and supplies the sorting, key
' and tool helpers used to build its menus. Selection events register, unregister, activate or
' load modules by the GUID taken from the event's host value, and on deselection pick which ribbon
' tab to show according to the frame's ribbon configuration. Handlers share class state such as
' _activeTabId, _contextualGroups, _activeModule and _frameConfig, which opening and closing
' events reset or refresh. Module and sequence lists are copied, sorted by caption or name, and
' handed out read-only, while tool keys are built from a name, GUID and value and parsed back by a
' fixed 36-character GUID length.
#Region " Option Statements "

Option Explicit On
Option Strict Off

#End Region

#Region " Imports "

Imports System.Collections.ObjectModel
Imports Contracts
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports Infragistics.Win.UltraWinToolbars
Imports Inputs
Imports Presentation
Imports RibbonModel

#End Region

Namespace App.Ribbon

#Region " Class ModuleMenuBuilder "

    Partial Friend Class ModuleMenuBuilder

#Region " Class Members "

        ''' <summary>
        ''' Held as Object and cast to ContextualTabGroup only when GetContextualTabGroup reads it,
        ''' so a field that was never set comes back as Nothing.
        ''' </summary>
        Private _modelViewTabGroup As Object
        Private _workspaceTabGroup As Object
        Private _canvasTabGroup As Object
        Private _paletteTabGroup As Object
        ''' <summary>
        ''' Backing field for SelectedWorkspaceId; read it through the property, because the setter
        ''' also updates the lookup name.
        ''' </summary>
        Private _selectedWorkspaceId As Guid

#Region " Properties "

        Public Property SelectedWorkspaceId As Guid
            Get
                Return Me._selectedWorkspaceId
            End Get
            Set(ByVal value As Guid)

                ' The value is stored before the lookup name is set, so the text passed on always
                ' matches the id the getter returns.
                Me._selectedWorkspaceId = value
                SetLookupName(Me, ConcatStrings(b.ResourceStrings.we(35280), value.ToString()))

            End Set
        End Property

#End Region

#Region " Operations "

        Private Sub HandleWorkspaceEvent(ByVal sender As IInputSource, ByVal e As Host)

            ' Only Selected and Deselected are handled; any other selection value leaves palette
            ' registration untouched.
            Select Case GetSelection(e)
                Case Selection.Deselected
                    UnregisterPaletteModule(Me, GetHostValue(e))
                Case Selection.Selected
                    RegisterPaletteModule(Me, GetHostValue(e))
            End Select

        End Sub

        Private Sub UpdateWorkspaceModules(ByVal sender As IInputSource, ByVal e As Host)

            ' Activation and loading both use the same palette module GUID from the host value,
            ' and activation runs first.
            If GetSelection(e) = Selection.Selected Then
                ActivateModuleById(Me, GetPaletteModuleGuid(GetHostValue(e)))
                LoadByGuid(Me, GetPaletteModuleGuid(GetHostValue(e)))
                SetLookupName(Me, ConcatStrings(b.ResourceStrings.we(35094), GetModuleName(GetHostValue(e))))
            ElseIf GetSelection(e) = Selection.Deselected Then
                ' On deselection a contextual group keyed by the active tab id takes priority over
                ' the home tab; the home tab is used only when no such group exists and UseHomeTab
                ' is set.
                If Me._contextualGroups.ContainsKey(Me._activeTabId) Then
                    ' Both branches switch tabs only when AutoselectContextTab is enabled;
                    ' otherwise the ribbon keeps its current tab.
                    If GetAutoselectContextTab(GetFrameRibbonConfiguration(Me._frameConfig)) Then
                        SetSelectedRibbonTab(Me._activeModule, ResolveProviderValue(Me._contextualGroups(Me._activeTabId)))
                    End If
                ElseIf GetUseHomeTab(GetFrameRibbonConfiguration(Me._frameConfig)) Then
                    If GetAutoselectContextTab(GetFrameRibbonConfiguration(Me._frameConfig)) Then
                        SetSelectedRibbonTab(Me._activeModule, GetRibbonTabByKey(GetRibbonTabs(Me._activeModule), b.ResourceStrings.we(35138)))
                        SetInstanceGuid(Me, GetInstanceGuid(Me))
                    End If
                End If
            End If

        End Sub

        Private Sub OnReserved(ByVal sender As IInputSource, ByVal e As Host)

        End Sub

        Private Sub RefreshWorkspaceState(ByVal sender As IInputSource, ByVal e As Host)

            ApplyIdentifier(Me, GetPaletteModuleGuid(GetHostValue(e)))

        End Sub

        Private Sub OnWorkspaceOpened(ByVal sender As IInputSource, ByVal e As WorkspaceOpenedEventArgs)

            If IsWorkspaceRegistered(Me, GetOpenedWorkspace(e)) Then
                ApplyIdentifierFlag(Me, GetModuleGuid(GetOpenedWorkspace(e)), True)
            End If

        End Sub

        Private Sub OnWorkspaceOpening(ByVal sender As IInputSource, ByVal e As WorkspaceOpeningInternalEventArgs)

            ' TryCast yields Nothing when the opening workspace does not implement IWithRibbonTab.
            Dim ribbonTabAdapter = TryCast(GetOpeningWorkspace(e), IWithRibbonTab)

            ' The ribbon state is set off and the frame state on before RefreshRibbonState runs,
            ' so the refresh sees both new values.
            ApplyRibbonState(Me, False)
            ApplyFrameState(Me, True)
            RefreshRibbonState(Me)

        End Sub

        Private Sub OnRibbonRefresh(ByVal sender As IInputSource, ByVal e As EventArgs)

            ApplyIdentifier(Me, GetModuleGuid(GetInputValue(sender)))

        End Sub

        Private Sub OnWorkspaceClosed(ByVal sender As IInputSource, ByVal e As EventArgs)

            ' After a close the active tab id is Guid.Empty, so the next deselection in
            ' UpdateWorkspaceModules looks up contextual groups by Guid.Empty.
            Me._activeTabId = Guid.Empty
            LoadByGuid(Me, Guid.Empty)

        End Sub

#Region " Methods "

        ''' <summary>
        ''' Builds a new list, leaving the input untouched: modules for which IsNamedModule is true
        ''' are dropped and the rest are sorted by caption. An empty input gives an empty
        ''' collection.
        ''' </summary>
        Private Function GetSortedCoreModules(ByVal modules As IEnumerable(Of Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo)) As ReadOnlyCollection(Of Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo)

            Dim pluginInfos As New List(Of Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo)

            For Each pluginInfo As Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo In modules
                If Not IsNamedModule(pluginInfo) Then
                    pluginInfos.Add(pluginInfo)
                End If
            Next : pluginInfos.Sort(AddressOf CompareModules)

            ' AsReadOnly wraps the new list rather than copying it, so callers cannot add, remove
            ' or reorder items.
            Return pluginInfos.AsReadOnly()

        End Function

        ''' <summary>
        ''' Same filter and caption sort as GetSortedCoreModules, for the desktop loader's
        ''' ModuleInfo type.
        ''' </summary>
        Private Function GetSortedDesktopModules(ByVal modules As IEnumerable(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo)) As ReadOnlyCollection(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo)

            Dim pluginInfos As New List(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo)

            For Each pluginInfo As Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo In modules
                If Not IsNamedModule(pluginInfo) Then
                    pluginInfos.Add(pluginInfo)
                End If
            Next : pluginInfos.Sort(AddressOf CompareModules)

            Return pluginInfos.AsReadOnly()

        End Function

        ''' <summary>
        ''' Takes Object parameters so one comparer serves both ModuleInfo types; with Option Strict
        ''' Off the caption lookup binds at run time.
        ''' </summary>
        Private Shared Function CompareModules(ByVal x As Object, ByVal y As Object) As Integer

            Return CompareStrings(GetModuleCaption(x), GetModuleCaption(y))

        End Function

        ''' <summary>
        ''' Unlike the module lists, no sequence is filtered out; every item is copied and then
        ''' sorted by name.
        ''' </summary>
        Private Function GetSortedDravaRexequences(ByVal sequences As DravaRexequenceCollection) As ReadOnlyCollection(Of DravaRexequence)

            Dim sortedSequences As New List(Of DravaRexequence)

            For Each sequence As DravaRexequence In sequences
                sortedSequences.Add(sequence)
            Next : sortedSequences.Sort(AddressOf CompareDravaRexequences)

            Return sortedSequences.AsReadOnly()

        End Function

        Private Shared Function CompareDravaRexequences(ByVal x As Object, ByVal y As Object) As Integer

            Return CompareStrings(GetSequenceName(x), GetSequenceName(y))
        End Function

        ''' <summary>
        ''' Same copy and name sort as GetSortedDravaRexequences, for the other sequence collection
        ''' type.
        ''' </summary>
        Private Function GetSortedDedravaRexequences(ByVal sequences As DedravaRexequenceCollection) As ReadOnlyCollection(Of DedravaRexequence)

            Dim sortedSequences As New List(Of DedravaRexequence)

            For Each sequence As DedravaRexequence In sequences
                sortedSequences.Add(sequence)
            Next : sortedSequences.Sort(AddressOf CompareDedravaRexequences)

            Return sortedSequences.AsReadOnly()

        End Function

        Private Shared Function CompareDedravaRexequences(ByVal x As Object, ByVal y As Object) As Integer

            Return CompareStrings(GetSequenceName(x), GetSequenceName(y))
        End Function

        Private Function BuildWorkspaceKey(ByVal name As String, ByVal guid As Guid, ByVal value As String) As String

            ' The format string comes from resources and receives the name, the GUID's default
            ' text and the value in that order; DirectCast needs FormatText to return a String.
            Return DirectCast(FormatText(b.ResourceStrings.we(35158), name, guid.ToString(), value), String)

        End Function

        Private Function CreateModuleButton(ByVal key As String, ByVal pluginInfo As Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo) As ButtonTool

            ' The module description is passed twice, as two separate arguments, and the result
            ' must be a ButtonTool or DirectCast throws InvalidCastException.
            Return DirectCast(CreateExchangeSequence(Me, key, GetModuleCaption(pluginInfo), GetModuleDescription(pluginInfo), GetModuleDescription(pluginInfo), GetModuleImage(pluginInfo)), ButtonTool)

        End Function

        ''' <summary>
        ''' Creates a ButtonTool, sets its caption, optional group, tooltip and images, and adds it
        ''' to _rootTools before returning it, so each call registers one more root tool.
        ''' </summary>
        Private Function CreateButtonTool(ByVal toolKey As String, ByVal caption As String, ByVal toolGroupKey As String, ByVal toolTipText As String, ByVal toolImage As System.Drawing.Image) As ButtonTool

            Dim toolInfo As ButtonTool
            Dim sharedProps As SharedProps

            toolInfo = New ButtonTool(toolKey)
            sharedProps = DirectCast(GetSharedProps(toolInfo), SharedProps)
            SetToolCaption(sharedProps, caption)
            ' An empty group key skips the named-item lookup, leaving the tool without a group.
            If Not IsStringEmpty(toolGroupKey) Then
                ApplyToolName(Me, toolInfo, FindNamedItem(Me, toolGroupKey))
            End If
            ApplyToolKey(Me, toolInfo, toolTipText)
            ' The same image is set on both the small and large appearances, so the tool looks the
            ' same at either ribbon size.
            SetAppearanceImage(GetToolAppearance(GetToolSmallAppearances(sharedProps)), toolImage)
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(sharedProps)), toolImage)
            sharedProps = Nothing
            AddRootTool(Me._rootTools, toolInfo) : Return toolInfo

        End Function

        Private Function BuildTitle(ByVal text As String) As String

            Dim title As String

            ' Five resource-defined replacements run in a fixed order, and each one works on the
            ' previous result, so reordering them can change the title.
            title = DirectCast(ReplaceText(text, b.ResourceStrings.we(35180), b.ResourceStrings.we(35186)), String)
            title = DirectCast(ReplaceText(title, b.ResourceStrings.we(35200), b.ResourceStrings.we(35206)), String)
            title = DirectCast(ReplaceText(title, b.ResourceStrings.we(35222), b.ResourceStrings.we(35228)), String)
            title = DirectCast(ReplaceText(title, b.ResourceStrings.we(35244), b.ResourceStrings.we(35250)), String)
            title = DirectCast(ReplaceText(title, b.ResourceStrings.we(35262), b.ResourceStrings.we(35268)), String)

            Return title

        End Function

        Private Sub RemoveToolByKey(ByVal menuGroups As ToolsCollection, ByVal key As String)

            ' The key is first resolved to an index in the same collection, and the tool at that
            ' index is removed.
            RemoveToolAt(menuGroups, IndexOfTool(menuGroups, key))

        End Sub

        ''' <summary>
        ''' Returns True only when key begins with toolGroupKey and a GUID follows it. The ByRef
        ''' outputs are assigned only on success, and because key is passed ByVal, trimming it here
        ''' leaves the caller's string unchanged.
        ''' </summary>
        Private Function TryParseWorkspaceKey(ByVal key As String, ByVal toolGroupKey As String, ByRef pluginGuid As Guid, ByRef contextGroup As String) As Boolean

            Dim parsedGuid As Guid

            If StartsWithText(key, toolGroupKey) Then
                key = DirectCast(RemoveText(key, 0, GetStringLength(toolGroupKey)), String)
                ' Thirty-six characters is the length of a hyphenated GUID. For example, the
                ' prefix plus a 36-character GUID gives contextGroup "", while the prefix plus
                ' that GUID plus "Home" gives contextGroup "Home".
                If GetStringLength(key) = 36 Then
                    If Belritro.simplebim.Developer.Core.Application.TryGetGuid(key, parsedGuid) Then
                        pluginGuid = parsedGuid
                        contextGroup = ""
                        Return True
                    Else
                        Return False
                    End If
                ElseIf GetStringLength(key) > 36 Then
                    If Belritro.simplebim.Developer.Core.Application.TryGetGuid(DirectCast(GetSubstring(key, 0, 36), String), parsedGuid) Then
                        pluginGuid = parsedGuid
                        contextGroup = DirectCast(SubstringFrom(key, 36), String)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' Fewer than 36 characters left after the prefix cannot hold a GUID, so the
                    ' key is rejected.
                    Return False
                End If
            Else
                Return False
            End If

        End Function

        Private Function GetContextualTabGroup(ByVal ribbonContext As RibbonContext) As ContextualTabGroup

            Select Case ribbonContext
                Case RibbonContext.Palette : Return DirectCast(Me._paletteTabGroup, ContextualTabGroup)
                Case RibbonContext.Canvas : Return DirectCast(Me._canvasTabGroup, ContextualTabGroup)
                Case RibbonContext.Workspace : Return DirectCast(Me._workspaceTabGroup, ContextualTabGroup)
                Case RibbonContext.ModelView : Return DirectCast(Me._modelViewTabGroup, ContextualTabGroup)
                ' Any context without a matching field returns Nothing, and callers must handle
                ' that case.
                Case Else : Return Nothing
            End Select

        End Function

        Private Sub ReportStatus(ByVal message As String)

            ' Messages go to the log only when ribbon event logging is enabled in the frame
            ' configuration, and are otherwise discarded.
            If IsRibbonEventLoggingEnabled(GetLog(Me._frameConfig)) Then
                LogInformation(message)
            End If

        End Sub

        Private Sub ApplyToolSettings(ByVal tool As ToolBase, ByVal text As String)

            Dim toolTipText As String
            Dim parts As String()

            ' A Nothing text leaves the tool's tooltip as it was.
            If text IsNot Nothing Then
                ' Text starting with the resource marker is split on backslashes: parts(1) becomes
                ' the tooltip title and parts(2) the body, so such text must contain at least two
                ' backslashes.
                If StartsWithText(text, b.ResourceStrings.we(35330)) Then
                    parts = DirectCast(SplitText(text, New Char() {"\"c}), String())
                    SetToolTipTitle(GetSharedProps(tool), parts(1))
                    ' The body is wrapped at 60 characters and its line breaks are then replaced
                    ' with a resource string, so the wrap points end up as that string.
                    toolTipText = DirectCast(WrapText(parts(2), 60), String)
                    toolTipText = DirectCast(ReplaceText(toolTipText, GetNewLine(), b.ResourceStrings.we(35336)), String)
                    SetToolTipText(GetSharedProps(tool), toolTipText)
                Else
                    ' Plain text gets no title; it is only wrapped at 60 characters, and its line
                    ' breaks are kept.
                    SetToolTipText(GetSharedProps(tool), WrapText(text, 60))
                End If
            End If

        End Sub

#End Region

#End Region

#End Region

    End Class

#End Region

End Namespace
