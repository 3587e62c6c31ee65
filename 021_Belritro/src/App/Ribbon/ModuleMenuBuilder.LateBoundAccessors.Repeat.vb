' Collects late-bound accessors for the ribbon menu builder: shared methods that take Object
' arguments, cast them with DirectCast to concrete Infragistics toolbar types, frame types, the
' input-source interface or this class, and then attach or detach an event handler, read or write
' a property, or call one method. Callers that hold only Object references, which Option Strict
' Off permits, go through these helpers to reach typed members. DirectCast throws
' InvalidCastException when a target is not the expected type. Two private instance helpers sit
' alongside them: one derives a tool's menu description from a caption, and one checks a module's
' configuration.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Belritro.simplebim.Developer.Core.Runtime.Loader
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win

Namespace App.Ribbon
Partial Friend Class ModuleMenuBuilder

    ''' <summary>
    ''' Derives the description shown for a ribbon tool from its caption and writes it into the
    ''' tool's shared properties. Captions shorter than the limit are used unchanged. Longer
    ''' captions get resource-string replacements and may be cut before a marker; if the result is
    ''' still too long, a truncated form with a resource suffix is used instead.
    ''' </summary>
    Private Sub UpdateToolCaption(ByVal tool As ToolBase, ByVal caption As String)

        Dim maxLength As Integer
        Dim description As String

        ' Leaves the tool untouched when resource 364 is not available. This check runs before the
        ' null check on the caption.
        If Not ResourceStrings.IsAvailable(364) Then Return

        ' Character limit for the description; every length test below compares against it.
        maxLength = 80

        ' A missing caption leaves the tool's existing description in place, because the method
        ' returns before SetMenuDescription is reached.
        If caption Is Nothing Then Return

        ' Lengths of 80 or more take the rewriting path, so a caption of exactly 80 characters is
        ' processed rather than copied.
        If GetStringLength(caption) >= maxLength Then

            ' The first rewrite works on the original caption; each later step works on this
            ' result.
            description = ReplaceText(caption, ResourceStrings.GetString(35350), ResourceStrings.GetString(35362))

            ' The marker is searched for in the original caption, and the cut position passed to
            ' GetSubstring is also an index into the caption, even though the substring is taken
            ' from the already rewritten description.
            If IndexOfText(caption, ResourceStrings.GetString(35374)) > -1 Then
                description = GetSubstring(description, 0, IndexOfText(caption, ResourceStrings.GetString(35382)))
            End If

            ' A second replacement is applied after the optional cut, so it only affects the text
            ' that was kept.
            description = ReplaceText(description, ResourceStrings.GetString(35390), ResourceStrings.GetString(35402))

            ' Uses a strict greater-than test, so a rewritten description of exactly 80 characters
            ' is kept as it is.
            If GetStringLength(description) > maxLength Then
                ' The fallback is built from the original caption, not the rewritten one: with
                ' maxLength = 80 it takes GetSubstring(caption, 0, 77) and appends resource 35414.
                description = ConcatStrings(GetSubstring(caption, 0, maxLength - 3), ResourceStrings.GetString(35414))
            End If

        Else

            description = caption

        End If

        ' Both branches meet here, so every non-null caption that passes the resource check ends
        ' with exactly one description write.
        SetMenuDescription(GetSharedProps(tool), description)

    End Sub

    ''' <summary>
    '''     Ist ein Modul das Applicationmodul
    ''' </summary>
    ''' <param name="moduleInfo">Modulinfo</param>
    ''' <returns>ja/nein</returns>
    Private Function IsNamedModule(ByVal moduleInfo As ModuleInfo) As Boolean

        ' Reads the module's configuration and reports whether it contains the key from resource
        ' 35424.
        Return ConfigurationContains(GetModuleConfiguration(moduleInfo), ResourceStrings.GetString(35424))

    End Function

    ''' <summary>
    ''' The Subtract helpers detach a handler from one of the eight change events on IInputSource.
    ''' The handler must be cast to the delegate type that matches its event, for example LeftStep
    ''' for LeftChanged. To undo a matching Add helper, pass the same delegate that was added.
    ''' </summary>
    Friend Shared Sub SubtractLeft(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).LeftChanged, DirectCast(handler, Inputs.IInputSource.LeftStep)
    End Sub

    Friend Shared Sub SubtractRight(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).RightChanged, DirectCast(handler, Inputs.IInputSource.RightStep)
    End Sub

    Friend Shared Sub SubtractBottom(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).BottomChanged, DirectCast(handler, Inputs.IInputSource.BottomStep)
    End Sub

    Friend Shared Sub SubtractTop(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).TopChanged, DirectCast(handler, Inputs.IInputSource.TopStep)
    End Sub

    Friend Shared Sub SubtractHeight(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).HeightChanged, DirectCast(handler, Inputs.IInputSource.HeightStep)
    End Sub

    Friend Shared Sub SubtractWidth(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).WidthChanged, DirectCast(handler, Inputs.IInputSource.WidthStep)
    End Sub

    Friend Shared Sub SubtractDepth(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).DepthChanged, DirectCast(handler, Inputs.IInputSource.DepthStep)
    End Sub

    Friend Shared Sub SubtractSpacing(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, Inputs.IInputSource).SpacingChanged, DirectCast(handler, Inputs.IInputSource.SpacingStep)
    End Sub

    ''' <summary>
    ''' The Add helpers are the attaching counterparts of the Subtract helpers above and cover the
    ''' same eight events with the same delegate pairing. A handler object of the wrong delegate
    ''' type fails at the DirectCast before any subscription happens.
    ''' </summary>
    Friend Shared Sub AddLeft(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).LeftChanged, DirectCast(handler, Inputs.IInputSource.LeftStep)
    End Sub

    Friend Shared Sub AddRight(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).RightChanged, DirectCast(handler, Inputs.IInputSource.RightStep)
    End Sub

    Friend Shared Sub AddBottom(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).BottomChanged, DirectCast(handler, Inputs.IInputSource.BottomStep)
    End Sub

    Friend Shared Sub AddTop(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).TopChanged, DirectCast(handler, Inputs.IInputSource.TopStep)
    End Sub

    Friend Shared Sub AddHeight(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).HeightChanged, DirectCast(handler, Inputs.IInputSource.HeightStep)
    End Sub

    Friend Shared Sub AddWidth(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).WidthChanged, DirectCast(handler, Inputs.IInputSource.WidthStep)
    End Sub

    Friend Shared Sub AddDepth(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).DepthChanged, DirectCast(handler, Inputs.IInputSource.DepthStep)
    End Sub

    Friend Shared Sub AddSpacing(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, Inputs.IInputSource).SpacingChanged, DirectCast(handler, Inputs.IInputSource.SpacingStep)
    End Sub

    ''' <summary>
    ''' Returns a constant True, so callers that branch on it always take the enabled path.
    ''' </summary>
    Friend Shared Function IsEnabled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns a constant False, so callers that consult it never skip caption handling.
    ''' </summary>
    Friend Shared Function ShouldSkipCaption() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The Remove and Add toolbar helpers that follow pair each toolbars-manager event with its
    ''' Infragistics delegate type. MouseEnterElement is reached through the
    ''' UltraComponentControlManagerBase cast instead of UltraToolbarsManager.
    ''' </summary>
    Friend Shared Sub RemoveBeforeToolActivateHandler(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, UltraToolbarsManager).BeforeToolActivate, DirectCast(handler, CancelableToolEventHandler)
    End Sub

    Friend Shared Sub RemoveMouseEnterElementHandler(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, UltraComponentControlManagerBase).MouseEnterElement, DirectCast(handler, UIElementEventHandler)
    End Sub

    Friend Shared Sub RemoveToolValueChangedHandler(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, UltraToolbarsManager).ToolValueChanged, DirectCast(handler, ToolEventHandler)
    End Sub

    Friend Shared Sub RemoveToolClickHandler(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, UltraToolbarsManager).ToolClick, DirectCast(handler, ToolClickEventHandler)
    End Sub

    Friend Shared Sub RemoveAfterRibbonTabSelectedHandler(ByVal target As Object, ByVal handler As Object)
        RemoveHandler DirectCast(target, UltraToolbarsManager).AfterRibbonTabSelected, DirectCast(handler, RibbonTabEventHandler)
    End Sub

    ''' <summary>
    ''' Attaching counterparts of the toolbar Remove helpers above, using the same event and
    ''' delegate pairs.
    ''' </summary>
    Friend Shared Sub AddBeforeToolActivateHandler(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, UltraToolbarsManager).BeforeToolActivate, DirectCast(handler, CancelableToolEventHandler)
    End Sub

    Friend Shared Sub AddMouseEnterElementHandler(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, UltraComponentControlManagerBase).MouseEnterElement, DirectCast(handler, UIElementEventHandler)
    End Sub

    Friend Shared Sub AddToolValueChangedHandler(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, UltraToolbarsManager).ToolValueChanged, DirectCast(handler, ToolEventHandler)
    End Sub

    Friend Shared Sub AddToolClickHandler(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, UltraToolbarsManager).ToolClick, DirectCast(handler, ToolClickEventHandler)
    End Sub

    Friend Shared Sub AddAfterRibbonTabSelectedHandler(ByVal target As Object, ByVal handler As Object)
        AddHandler DirectCast(target, UltraToolbarsManager).AfterRibbonTabSelected, DirectCast(handler, RibbonTabEventHandler)
    End Sub

    ''' <summary>
    ''' Writes the builder's private toolbar field. The value must be an UltraToolbarsManager, or
    ''' Nothing, which DirectCast passes through.
    ''' </summary>
    Friend Shared Sub SetToolbar(ByVal target As Object, ByVal value As Object)
        DirectCast(target, ModuleMenuBuilder)._toolbar = DirectCast(value, UltraToolbarsManager)
    End Sub

    Friend Shared Function GetToolbar(ByVal target As Object) As Object
        Return DirectCast(target, ModuleMenuBuilder)._toolbar
    End Function

    ''' <summary>
    ''' Returns the manager's Tools collection as Object, for use with other late-bound calls.
    ''' </summary>
    Friend Shared Function GetToolbarTools(ByVal target As Object) As Object
        Return DirectCast(target, UltraToolbarsManager).Tools
    End Function

    Friend Shared Function GetRibbon(ByVal target As Object) As Object
        Return DirectCast(target, UltraToolbarsManager).Ribbon
    End Function

    Friend Shared Function GetApplicationMenu(ByVal target As Object) As Object
        Return DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).ApplicationMenu
    End Function

    Friend Shared Function GetTabItemToolbar(ByVal target As Object) As Object
        Return DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).TabItemToolbar
    End Function

    Friend Shared Function GetContextualTabGroups(ByVal target As Object) As Object
        Return DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).ContextualTabGroups
    End Function

    ''' <summary>
    ''' Adds the group to the collection and returns the Integer result of the collection's Add
    ''' call.
    ''' </summary>
    Friend Shared Function AddContextualTabGroup(ByVal target As Object, ByVal group As Object) As Integer
        Return DirectCast(target, ContextualTabGroupCollection).Add(DirectCast(group, ContextualTabGroup))
    End Function

    Friend Shared Sub SetContextualTabGroupVisible(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, ContextualTabGroup).Visible = value
    End Sub

    ''' <summary>
    ''' Culture-aware and case-insensitive, so two keys that differ only in letter case compare as
    ''' equal.
    ''' </summary>
    Friend Shared Function GetCaseInsensitiveComparer() As Object
        Return StringComparer.CurrentCultureIgnoreCase
    End Function

    ''' <summary>
    ''' Routes to the instance method SetSelectedWorkspaceId, so selecting a workspace by Guid
    ''' follows the same path as a direct call.
    ''' </summary>
    Friend Shared Sub LoadByGuid(ByVal target As Object, ByVal workspaceId As Guid)
        DirectCast(target, ModuleMenuBuilder).SetSelectedWorkspaceId(workspaceId)
    End Sub

    ''' <summary>
    ''' Calls BuildRibbonLayout on the builder; the rebuild itself is done entirely by that method.
    ''' </summary>
    Friend Shared Sub ResetHost(ByVal target As Object)
        DirectCast(target, ModuleMenuBuilder).BuildRibbonLayout()
    End Sub

    ''' <summary>
    ''' The next three getters form a chain: DockFrame to FrameConfiguration to RibbonConfiguration
    ''' to the HideRibbon flag. Each step expects the previous step's result as its target.
    ''' </summary>
    Friend Shared Function GetFrameConfiguration(ByVal target As Object) As Object
        Return DirectCast(target, DockFrame).Configuration
    End Function

    Friend Shared Function GetFrameRibbonConfiguration(ByVal target As Object) As Object
        Return DirectCast(target, FrameConfiguration).Ribbon
    End Function

    Friend Shared Function GetHideRibbon(ByVal target As Object) As Boolean
        Return DirectCast(target, RibbonConfiguration).HideRibbon
    End Function

    Friend Shared Sub SetToolbarVisible(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, UltraToolbarsManager).Visible = value
    End Sub

    ''' <summary>
    ''' Stores the value in the builder's private workspace manager field, typed as IInputSource,
    ''' the same interface whose events the Add and Subtract helpers handle.
    ''' </summary>
    Friend Shared Sub SetWorkspaceManager(ByVal target As Object, ByVal value As Object)
        DirectCast(target, ModuleMenuBuilder)._workspaceManager = DirectCast(value, Inputs.IInputSource)
    End Sub

    Friend Shared Function GetRibbonCaption(ByVal target As Object) As Object
        Return DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).Caption
    End Function

    Friend Shared Sub SetRibbonCaption(ByVal target As Object, ByVal value As Object)
        ' The value is cast to String, so only a string or Nothing is accepted as a caption.
        DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).Caption = DirectCast(value, String)
    End Sub

    Friend Shared Function GetIsMinimized(ByVal target As Object) As Boolean
        Return DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).IsMinimized
    End Function

    Friend Shared Sub SetIsMinimized(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).IsMinimized = value
    End Sub

    Friend Shared Function GetRibbonTabs(ByVal target As Object) As Object
        Return DirectCast(target, Infragistics.Win.UltraWinToolbars.Ribbon).Tabs
    End Function

    ''' <summary>
    ''' Indexes the tab collection by a string key; whatever the collection's default indexer does
    ''' with a missing key is what the caller receives.
    ''' </summary>
    Friend Shared Function GetRibbonTabByKey(ByVal target As Object, ByVal key As Object) As Object
        Return DirectCast(target, RibbonTabCollectionBase)(DirectCast(key, String))
    End Function

    Friend Shared Function GetRibbonTabVisible(ByVal target As Object) As Boolean
        Return DirectCast(target, RibbonTab).Visible
    End Function

    Friend Shared Function GetUseHomeTab(ByVal target As Object) As Boolean
        Return DirectCast(target, RibbonConfiguration).UseHomeTab
    End Function

    Friend Shared Sub SetRibbonTabVisible(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, RibbonTab).Visible = value
    End Sub

    Friend Shared Function GetApplicationTabs(ByVal target As Object) As Object
        Return DirectCast(target, RibbonConfiguration).ApplicationTabs
    End Function

    Friend Shared Function GetItemKey(ByVal target As Object) As Object
        Return DirectCast(target, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonItemBase).Key
    End Function

    ''' <summary>
    ''' Together with DisposeEnumerator, lets late-bound code drive an enumeration by hand: call
    ''' MoveNext until it returns False, then dispose the enumerator.
    ''' </summary>
    Friend Shared Function AdvanceEnumerator(ByVal target As Object) As Boolean
        Return DirectCast(target, IEnumerator).MoveNext()
    End Function

    ''' <summary>
    ''' Throws InvalidCastException for an enumerator that does not implement IDisposable, so call
    ''' it only on enumerators known to be disposable.
    ''' </summary>
    Friend Shared Sub DisposeEnumerator(ByVal target As Object)
        DirectCast(target, IDisposable).Dispose()
    End Sub

    Friend Shared Function GetSharedProps(ByVal target As Object) As Object
        Return DirectCast(target, ToolBase).SharedProps
    End Function

    Friend Shared Sub SetSharedPropsEnabled(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, SharedProps).Enabled = value
    End Sub

    ''' <summary>
    ''' Passes the flag straight to the manager's EndUpdate.
    ''' </summary>
    Friend Shared Sub EndToolbarUpdate(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, UltraToolbarsManager).EndUpdate(value)
    End Sub

    Friend Shared Function GetDockHeight2(ByVal target As Object, ByVal position As DockedPosition) As Integer
        Return DirectCast(target, UltraToolbarsManager).GetDockHeight(position)
    End Function

    Friend Shared Sub OpenRecentFile(ByVal target As Object, ByVal fileName As Object)
        DirectCast(target, DockFrame).OpenRecentFile(DirectCast(fileName, String))
    End Sub

    Friend Shared Sub RefreshFrame(ByVal target As Object)
        DirectCast(target, DockFrame).RefreshFrame()
    End Sub

    Friend Shared Function GetFileName(ByVal target As Object) As Object
        Return DirectCast(target, FileInfo).Name
    End Function

    ''' <summary>
    ''' Forwards the target uncast, so any type checking is left to DockFrame.GetDockFrameTag.
    ''' </summary>
    Friend Shared Function GetDockFrameTag(ByVal target As Object) As Object
        Return DockFrame.GetDockFrameTag(target)
    End Function

    Friend Shared Sub AddMruItem(ByVal target As Object, ByVal item As Object)
        DirectCast(target, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList).AddItem(DirectCast(item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonListItem))
    End Sub

    Friend Shared Sub OpenDockFrameFile(ByVal target As Object, ByVal fileName As Object)
        DirectCast(target, DockFrame).OpenDockFrameFile(DirectCast(fileName, String))
    End Sub

    ''' <summary>
    ''' The four state helpers that start here route to instance methods with different names: this
    ''' one to SetRibbonState, then SetOwnerFlag, EnableTabs and ApplyOpenState. Check the called
    ''' method, not the helper's name, before changing behavior.
    ''' </summary>
    Friend Shared Sub ApplyRibbonState(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, ModuleMenuBuilder).SetRibbonState(value)
    End Sub

    Friend Shared Sub ApplyFrameState(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, ModuleMenuBuilder).SetOwnerFlag(value)
    End Sub

    Friend Shared Sub RefreshRibbonState(ByVal target As Object)
        DirectCast(target, ModuleMenuBuilder).EnableTabs()
    End Sub

    Friend Shared Sub SetFrameFlag(ByVal target As Object, ByVal value As Boolean)
        DirectCast(target, ModuleMenuBuilder).ApplyOpenState(value)
    End Sub

    Friend Shared Sub OpenFrameFile(ByVal target As Object, ByVal fileName As Object)
        DirectCast(target, DockFrame).OpenFrameFile(DirectCast(fileName, String))
    End Sub

    ''' <summary>
    ''' Casts the path to String and defers the temporary-file test to Cube.IsTempFile.
    ''' </summary>
    Friend Shared Function IsTempFilePath(ByVal path As Object) As Boolean
        Return Cube.IsTempFile(DirectCast(path, String))
    End Function

    Friend Shared Function GetMruListName(ByVal target As Object) As Object
        Return DirectCast(target, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList).Name
    End Function

    ''' <summary>
    ''' With textCompare True, StrComp ignores case, so "abc" against "ABC" returns 0. With False it
    ''' compares binary character codes, so the same pair returns 1 because 'a' (97) sorts after 'A'
    ''' (65). The result is always -1, 0 or 1.
    ''' </summary>
    Friend Shared Function CompareStringsInvariant(ByVal left As Object, ByVal right As Object, ByVal textCompare As Boolean) As Integer
        Return StrComp(DirectCast(left, String), DirectCast(right, String), If(textCompare, CompareMethod.Text, CompareMethod.Binary))
    End Function

    Friend Shared Sub SetFrameTitle2(ByVal target As Object, ByVal title As Object)
        DirectCast(target, DockFrame).SetFrameTitle(DirectCast(title, String))
    End Sub

    ''' <summary>
    ''' Passes the flag unchanged to Cube.GetTempFolder and returns its result as Object.
    ''' </summary>
    Friend Shared Function GetTempFolderPath(ByVal value As Boolean) As Object
        Return Cube.GetTempFolder(value)
    End Function

    ''' <summary>
    ''' Uses the single-argument String.StartsWith, which compares case-sensitively with the current
    ''' culture.
    ''' </summary>
    Friend Shared Function StartsWithText(ByVal text As Object, ByVal value As Object) As Boolean
        Return DirectCast(text, String).StartsWith(DirectCast(value, String))
    End Function

    ''' <summary>
    ''' Returns the application menu's ToolAreaLeft as Object; the target must be an
    ''' ApplicationMenu, such as the value from GetApplicationMenu.
    ''' </summary>
    Friend Shared Function GetApplicationMenuToolAreaLeft(ByVal target As Object) As Object
        Return DirectCast(target, ApplicationMenu).ToolAreaLeft
    End Function

End Class
End Namespace
