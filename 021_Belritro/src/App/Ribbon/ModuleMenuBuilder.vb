' Drives a module's ribbon: it shows or hides tabs, enables or disables a set of cached ribbon
' objects, and keeps most-recently-used file lists. The MRU methods share one order of steps. The
' host opens or titles the file, the frame refreshes, and some methods then apply a fixed
' four-call ribbon state sequence. Only after that is a RibbonListItem added to one list in
' _mruLists. Shared state is the _mruLists dictionary, the _isOpen flag, and the cached objects
' that ApplyOpenState toggles together.
Imports Belritro.simplebim.Developer.Desktop.Ribbon

Namespace App.Ribbon

    Partial Friend Class ModuleMenuBuilder
        Private _host As Object
        Private _activeModule As Object
        ''' <summary>
        ''' MRU lists keyed by string. GetRecentItems and similar methods look a list up by key,
        ''' while AddItemToMruLists and AddRecentItemToLists match on each list's name instead.
        ''' </summary>
        Private _mruLists As Dictionary(Of String, RibbonMruList)
        ''' <summary>
        ''' Holds the last value ApplyOpenState stored when its guard passed, and ReadOpenState
        ''' returns it.
        ''' </summary>
        Private _isOpen As Boolean
        ''' <summary>
        ''' This and the other cached objects and _currentMenu may each be Nothing, and
        ''' ApplyOpenState skips any that are.
        ''' </summary>
        Private _cachedResult1 As Object
        Private _currentMenu As Object
        Private _cachedResult2 As Object
        Private _cachedResult3 As Object
        Private _cachedResult4 As Object
#Region " Ribbon "
        Friend Function IsOwnerFlagSet() As Boolean
            ' Finds a tab by a resource-string key among the active module's tabs and reports
            ' whether it is visible.
            Return GetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._activeModule), ResourceStrings.we(32662)))
        End Function
        Friend Sub SetOwnerFlag(ByVal visible As Boolean)
            ' When the frame's ribbon configuration uses a home tab, that tab follows the
            ' argument. Otherwise a tab under a different key is hidden, whatever the argument.
            If GetUseHomeTab(GetFrameRibbonConfiguration(Me._frameConfig)) Then
                Call SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._activeModule), ResourceStrings.we(32682)), visible)
            Else : Call SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._activeModule), ResourceStrings.we(32702)), False)
            End If
        End Sub
        Friend Sub DisableTabs()
            ' Each application tab listed in the frame configuration is matched by key in the
            ' active module's ribbon and hidden. EnableTabs does the same but shows them.
            For Each item As RibbonTab In GetApplicationTabs(GetFrameRibbonConfiguration(Me._frameConfig))
                Call SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._activeModule), GetItemKey(item)), False)
            Next
        End Sub
        Friend Sub EnableTabs()
            For Each item As RibbonTab In GetApplicationTabs(GetFrameRibbonConfiguration(Me._frameConfig))
                Call SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._activeModule), GetItemKey(item)), True)
            Next
        End Sub
        Friend Function ReadOpenState() As Boolean
            Return Me._isOpen
        End Function
        Friend Sub ApplyOpenState(ByVal value As Boolean)
            ' The whole update depends on Gek4ejh2A(248). When it is false, _isOpen keeps its old
            ' value and nothing changes. For example, ApplyOpenState(False) with the guard true
            ' and only _currentMenu set stores False and disables just _currentMenu's shared
            ' properties.
            If ResourceStrings.Gek4ejh2A(248) Then
                Me._isOpen = value
                If Me._cachedResult2 IsNot Nothing Then
                    Call SetSharedPropsEnabled(GetSharedProps(Me._cachedResult2), value)
                End If
                If Me._cachedResult3 IsNot Nothing Then
                    Call SetSharedPropsEnabled(GetSharedProps(Me._cachedResult3), value)
                End If
                If Me._cachedResult4 IsNot Nothing Then
                    Call SetSharedPropsEnabled(GetSharedProps(Me._cachedResult4), value)
                End If
                If Me._cachedResult1 IsNot Nothing Then
                    Call SetSharedPropsEnabled(GetSharedProps(Me._cachedResult1), value)
                End If
                If Me._cachedResult1 IsNot Nothing Then
                    Call SetSharedPropsEnabled(GetSharedProps(Me._cachedResult1), value)
                End If
                If Me._currentMenu IsNot Nothing Then
                    Call SetSharedPropsEnabled(GetSharedProps(Me._currentMenu), value)
                End If
            End If
        End Sub
        Friend Sub ShowDockedToolbar()
            Call EndToolbarUpdate(GetToolbar(Me), True)
        End Sub
        Friend Function ReadDockPosition() As Integer
            ' Reads the height of the toolbar's top docked area.
            Return GetDockHeight2(GetToolbar(Me), Infragistics.Win.UltraWinToolbars.DockedPosition.Top)
        End Function
#End Region
#Region " MRU "
        Friend Sub AddRecentFile(ByVal fullName As String)
            ' The file is opened and the frame refreshed before the list is touched, so an
            ' exception from either call leaves the MRU list unchanged.
            Call OpenRecentFile(Me._host, fullName)
            Call RefreshFrame(Me._host)
            Dim fileinfo As System.IO.FileInfo = New System.IO.FileInfo(fullName)
            ' The display text comes from the FileInfo through GetFileName and GetDockFrameTag.
            ' The full path becomes the item's first argument.
            Dim name As String = CStr(GetDockFrameTag(GetFileName(fileinfo)))
            Dim docrent1Menu As RibbonMruList
            ' When no list exists under the tested key, the file is still opened but nothing is
            ' recorded.
            If Me._mruLists.ContainsKey(ResourceStrings.we(32722)) Then
                docrent1Menu = Me._mruLists.Item(ResourceStrings.we(32742))
                Call AddMruItem(docrent1Menu, New RibbonListItem(fullName, name))
            End If
        End Sub
        Friend Sub RegisterRecentFile(ByVal fullName As String)
            ' Follows the same steps as AddRecentFile, but tests and reads its own resource keys.
            Call OpenRecentFile(Me._host, fullName)
            Call RefreshFrame(Me._host)
            Dim fileinfo As System.IO.FileInfo = New System.IO.FileInfo(fullName)
            Dim name As String = CStr(GetDockFrameTag(GetFileName(fileinfo)))
            Dim docrent1Menu As RibbonMruList
            If Me._mruLists.ContainsKey(ResourceStrings.we(32762)) Then
                docrent1Menu = Me._mruLists.Item(ResourceStrings.we(32782))
                Call AddMruItem(docrent1Menu, New RibbonListItem(fullName, name))
            End If
        End Sub
        Friend Sub ResetMruStorage()
            ' Passes an empty string to the host's open call and adds nothing to any MRU list.
            Call OpenRecentFile(Me._host, String.Empty)
            Call RefreshFrame(Me._host)
        End Sub
        Friend Sub StoreMruEntry(ByVal fileName As String)
            Call OpenDockFrameFile(Me._host, fileName)
            Call RefreshFrame(Me._host)
            ' Four-call sequence also used by AddItemToMruLists, UpdateMruStorage and
            ' RefreshRibbon: ribbon state False, frame state True, refresh, then frame flag True.
            Call ApplyRibbonState(Me, False)
            Call ApplyFrameState(Me, True)
            Call RefreshRibbonState(Me)
            Call SetFrameFlag(Me, True)
        End Sub
        Friend Sub AddItemToMruLists(ByVal fileName As String, ByVal mruFolder As String)
            ' Nothing runs unless Gek4ejh2A(252) is true.
            If ResourceStrings.Gek4ejh2A(252) Then
                Call OpenFrameFile(Me._host, fileName)
                Call RefreshFrame(Me._host)
                Call ApplyRibbonState(Me, False)
                Call ApplyFrameState(Me, True)
                Call RefreshRibbonState(Me)
                Call SetFrameFlag(Me, True)
                ' A Nothing name or a temp-file path still opens the frame and applies ribbon
                ' state, but records no MRU entry.
                If fileName Is Nothing Then Return
                If IsTempFilePath(fileName) Then Return
                Dim fileinfo As System.IO.FileInfo = New System.IO.FileInfo(fileName)
                Dim name As String = CStr(GetDockFrameTag(GetFileName(fileinfo)))
                ' Lists are scanned in dictionary order, and the first one whose name equals
                ' mruFolder gets the item before the method returns. At most one list is updated,
                ' and with no match none is.
                For Each item As KeyValuePair(Of String, RibbonMruList) In Me._mruLists
                    If GetMruListName(item.Value) = mruFolder Then
                        Call AddMruItem(item.Value, New RibbonListItem(fileName, name))
                        Return
                    End If
                Next
            End If
        End Sub
        Friend Sub UpdateMruStorage(ByVal fileName As String)
            Call SetFrameTitle2(Me._host, fileName)
            Call ApplyRibbonState(Me, False)
            Call ApplyFrameState(Me, True)
            Call RefreshRibbonState(Me)
            Call SetFrameFlag(Me, True)
        End Sub
        Friend Sub AddRecentItemToLists(ByVal fileName As String, ByVal mruFolder As String)
            ' The guard is inverted here, so the body runs only when Gek4ejh2A(256) is false.
            ' Unlike AddItemToMruLists, it skips the ribbon state sequence.
            If Not ResourceStrings.Gek4ejh2A(256) Then
                Call OpenFrameFile(Me._host, fileName)
                Call RefreshFrame(Me._host)
                If fileName Is Nothing Then Return
                Dim fileinfo As System.IO.FileInfo = New System.IO.FileInfo(fileName)
                Dim name As String = CStr(GetDockFrameTag(GetFileName(fileinfo)))
                ' The temp-path test happens after FileInfo is built and compares the start of
                ' fileName with GetTempFolderPath(True).
                If StartsWithText(fileName, GetTempFolderPath(True)) Then Return
                For Each item As KeyValuePair(Of String, RibbonMruList) In Me._mruLists
                    If GetMruListName(item.Value) = mruFolder Then
                        Call AddMruItem(item.Value, New RibbonListItem(fileName, name))
                        Return
                    End If
                Next
            End If
        End Sub
        Friend Sub RefreshRibbon()
            Call ApplyRibbonState(Me, False)
            Call ApplyFrameState(Me, True)
            Call RefreshRibbonState(Me)
            Call SetFrameFlag(Me, True)
        End Sub
        Friend Function GetRecentItems() As System.Collections.ObjectModel.ReadOnlyCollection(Of RibbonListItem)
            ' Returns the list's own Items. When the key is absent, callers get a new empty
            ' read-only collection, never Nothing.
            If Me._mruLists.ContainsKey(ResourceStrings.we(32802)) Then
                Dim tagList As RibbonMruList = Me._mruLists.Item(ResourceStrings.we(32822))
                Return tagList.Items
            Else
                Return New System.Collections.ObjectModel.ReadOnlyCollection(Of RibbonListItem)(New List(Of RibbonListItem))
            End If
        End Function
        Friend Function GetRecentItemsFor(ByVal standardFolder As String) As System.Collections.ObjectModel.ReadOnlyCollection(Of RibbonListItem)
            ' The key is a resource prefix joined to standardFolder. For example, folder "Docs"
            ' tests the prefix followed by "Docs".
            If Me._mruLists.ContainsKey(ResourceStrings.we(32842) & standardFolder) Then
                Dim tagList As RibbonMruList = Me._mruLists.Item(ResourceStrings.we(32870) & standardFolder)
                Return tagList.Items
            Else
                Return New System.Collections.ObjectModel.ReadOnlyCollection(Of RibbonListItem)(New List(Of RibbonListItem))
            End If
        End Function
#End Region
    End Class

End Namespace
