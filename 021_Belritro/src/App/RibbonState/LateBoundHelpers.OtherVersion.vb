' Members of LateBoundHelpers.vb that nothing calls: the recent-file handling of another frame version (the
' frame keeps its recent files in DockFrame.Mru's RecentFileRecord); moved whole, kept out of the build (README).
Imports System.IO
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports ResourceStrings

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

    ''' <summary>
    ''' Loads the MRU control with the path and refreshes it, then adds an item for the path to the
    ''' list found under a string-table key. The item is paired with the frame key derived from the
    ''' file's name.
    ''' </summary>
    Friend Sub AddRecentFile(ByVal recentFile As String)

        Dim rml As RibbonMruList = Nothing
        Dim fi As FileInfo
        Dim m_ext As String

        LoadFrameDocument(Me._mruControl, recentFile)
        RefreshFrame(Me._mruControl)

        fi = New FileInfo(recentFile)

        ' DirectCast fails with InvalidCastException if GetFrameKey returns an object that is not
        ' a String, so the key must already be text.
        m_ext = DirectCast(GetFrameKey(GetFileName(fi)), String)

        ' When the lookup key is absent, the control has still been reloaded and refreshed, but no
        ' list gets an item.
        If Me._mruLists.ContainsKey(StringTable.GetString(32722)) Then
            rml = Me._mruLists(StringTable.GetString(32742))
            AddMruItem(rml, New RibbonListItem(recentFile, m_ext))
        End If

    End Sub


    ''' <summary>
    ''' Follows the same steps as AddRecentFile, but with different string-table keys for the list
    ''' lookup.
    ''' </summary>
    Friend Sub UpdateRecentFile(ByVal recentFile As String)

        Dim rml As RibbonMruList = Nothing
        Dim fi As FileInfo
        Dim m_ext As String

        LoadFrameDocument(Me._mruControl, recentFile)
        RefreshFrame(Me._mruControl)

        fi = New FileInfo(recentFile)

        m_ext = DirectCast(GetFrameKey(GetFileName(fi)), String)

        If Me._mruLists.ContainsKey(StringTable.GetString(32762)) Then
            rml = Me._mruLists(StringTable.GetString(32782))
            AddMruItem(rml, New RibbonListItem(recentFile, m_ext))
        End If

    End Sub


    ''' <summary>
    ''' Loads the control with an empty path and refreshes it; the lists in _mruLists keep their
    ''' items.
    ''' </summary>
    Friend Sub ClearRecentFiles()

        LoadFrameDocument(Me._mruControl, String.Empty)
        RefreshFrame(Me._mruControl)

    End Sub


    ''' <summary>
    ''' Opens the file in the control, then runs the same closing steps used elsewhere in this
    ''' class: clear the pending refresh, turn visibility on, refresh the layout, lock.
    ''' </summary>
    Friend Sub SelectRecentFile(ByVal recentFile As String)

        OpenFrameDocument(Me._mruControl, recentFile)
        RefreshFrame(Me._mruControl)
        SetPendingRefresh(False)
        SetVisibilityState(True)
        RefreshLayout()
        SetLocked(True)

    End Sub


    Friend Sub AddItemToAllLists(ByVal recentFile As String, ByVal listName As String)

        Dim m_ext As String
        Dim fi As FileInfo

        ' Everything, including the list update, happens only while flag 264 is set.
        If StringTable.GetFlag(264) Then
            SelectFrame(Me._mruControl, recentFile)
            RefreshFrame(Me._mruControl)
            SetPendingRefresh(False)
            SetVisibilityState(True)
            RefreshLayout()
            SetLocked(True)

            ' A null path or a temp file still gets the UI steps above, but no list item.
            If recentFile IsNot Nothing AndAlso Not IsTempFile(recentFile) Then
                fi = New FileInfo(recentFile)
                m_ext = DirectCast(GetFrameKey(GetFileName(fi)), String)

                ' Only the first list whose name compares equal to listName gets the item; Return
                ' ends the scan there.
                For Each pair As KeyValuePair(Of String, RibbonMruList) In Me._mruLists
                    If CompareStrings(GetMruListName(pair.Value), listName, False) = 0 Then
                        AddMruItem(pair.Value, New RibbonListItem(recentFile, m_ext))
                        Return
                    End If
                Next
            End If
        End If

    End Sub


    Friend Sub RefreshMenu(ByVal title As String)

        SetFrameTitle3(Me._mruControl, title)
        SetPendingRefresh(False)
        SetVisibilityState(True)
        RefreshLayout()
        SetLocked(True)

    End Sub


    ''' <summary>
    ''' Runs while flag 268 is clear and skips the state and layout steps. Temp files are excluded
    ''' by comparing the path's prefix against GetTempFolder(True), not through IsTempFile.
    ''' </summary>
    Friend Sub AddItemToMatchingLists(ByVal recentFile As String, ByVal listName As String)

        Dim m_ext As String
        Dim fi As FileInfo

        If Not StringTable.GetFlag(268) Then
            SelectFrame(Me._mruControl, recentFile)
            RefreshFrame(Me._mruControl)

            fi = New FileInfo(recentFile)
            m_ext = DirectCast(GetFrameKey(GetFileName(fi)), String)

            If recentFile IsNot Nothing AndAlso Not StartsWithText(recentFile, GetTempFolder(True)) Then
                For Each pair As KeyValuePair(Of String, RibbonMruList) In Me._mruLists
                    If CompareStrings(GetMruListName(pair.Value), listName, False) = 0 Then
                        AddMruItem(pair.Value, New RibbonListItem(recentFile, m_ext))
                        Return
                    End If
                Next
            End If
        End If

    End Sub


End Class
End Namespace
