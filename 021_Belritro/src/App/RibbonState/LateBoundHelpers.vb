' Shows, hides, enables and disables ribbon tabs and tools through late-bound Object handles, and
' exposes the ribbon's recent-item lists. Tab methods read the ribbon configuration from
' _frameConfiguration and find each live tab in the ribbon's tab collection by key.
' SetEnabledState stores the requested state in _enabled and applies it to each cached panel,
' group, footer and tool handle that is set. The recent-item properties look up _mruLists and fall
' back to an empty read-only collection.
Imports System.Collections.ObjectModel
Imports System.IO
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinToolbars
Imports ResourceStrings

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

    ''' <summary>
    ''' Every tab method derives the ribbon configuration from this, so it must be set before those
    ''' methods are called.
    ''' </summary>
    Private _frameConfiguration As Object
    Private _mruLists As Dictionary(Of String, RibbonMruList)
    Private _enabled As Boolean
    ''' <summary>
    ''' SetEnabledState skips each of these handles while it is still Nothing, so they may be
    ''' resolved lazily.
    ''' </summary>
    Private _resolvedTool As Object
    Private _lastTool As Object
    Private _resolvedPanel As Object
    Private _resolvedGroup As Object
    Private _footerHandle As Object


    Friend Sub ApplyTabState(ByVal value As Boolean)

        ' When the configuration's use-home-tab setting is on, the tab found by the first key
        ' follows value; otherwise the tab found by the second key is hidden whatever value is.
        If GetUseHomeTab(GetRibbonConfiguration(Me._frameConfiguration)) Then
            SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._ribbon), StringTable.GetString(32682)), value)
        Else
            SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._ribbon), StringTable.GetString(32702)), False)
        End If

    End Sub


    Friend Sub DisableTabs()

        ' Each configured application tab is matched to the live ribbon tab through its item key,
        ' so the configured keys must match the ribbon's tab keys.
        For Each item As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab In CType(GetApplicationTabs(GetRibbonConfiguration(Me._frameConfiguration)), Collection(Of Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab))
            SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._ribbon), GetRibbonItemKey(item)), False)
        Next

    End Sub


    Friend Sub EnableTabs()

        For Each item As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab In CType(GetApplicationTabs(GetRibbonConfiguration(Me._frameConfiguration)), Collection(Of Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab))
            SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(Me._ribbon), GetRibbonItemKey(item)), True)
        Next
    End Sub


    Friend ReadOnly Property IsEnabled As Boolean
        Get
            Return Me._enabled
        End Get
    End Property


    Friend Sub SetEnabledState(ByVal value As Boolean)

        ' When this flag is off, nothing changes, not even _enabled, so IsEnabled keeps returning
        ' its earlier value.
        If StringTable.GetFlag(260) Then
            Me._enabled = value

            If Me._resolvedPanel IsNot Nothing Then
                SetSharedPropsEnabled(GetSharedProps(Me._resolvedPanel), value)
            End If

            If Me._resolvedGroup IsNot Nothing Then
                SetSharedPropsEnabled(GetSharedProps(Me._resolvedGroup), value)
            End If

            If Me._footerHandle IsNot Nothing Then
                SetSharedPropsEnabled(GetSharedProps(Me._footerHandle), value)
            End If

            If Me._resolvedTool IsNot Nothing Then
                SetSharedPropsEnabled(GetSharedProps(Me._resolvedTool), value)
            End If

            If Me._resolvedTool IsNot Nothing Then
                SetSharedPropsEnabled(GetSharedProps(Me._resolvedTool), value)
            End If

            If Me._lastTool IsNot Nothing Then
                SetSharedPropsEnabled(GetSharedProps(Me._lastTool), value)
            End If
        End If

    End Sub


    Friend Sub ActivateMenu()
        EndToolbarsUpdate(GetToolbar(), True)
    End Sub


    Friend ReadOnly Property DockPosition As Integer
        Get
            ' Asks the toolbar for the height of its top docked area.
            Return GetDockHeight(GetToolbar(), DockedPosition.Top)
        End Get
    End Property


    Friend Sub ResetMenu()

        ' The refresh is cleared and visibility restored before the layout is refreshed, and
        ' locking comes last.
        SetPendingRefresh(False)
        SetVisibilityState(True)
        RefreshLayout()
        SetLocked(True)

    End Sub


    Friend ReadOnly Property RecentItems() As ReadOnlyCollection(Of RibbonListItem)
        Get
            If Me._mruLists.ContainsKey(StringTable.GetString(32802)) Then
                Dim rml As RibbonMruList = Me._mruLists(StringTable.GetString(32822))
                Return rml.Items
            Else
                ' A new empty list is wrapped on every call, so callers never share or modify it.
                Return New ReadOnlyCollection(Of RibbonListItem)(New List(Of RibbonListItem)())
            End If
        End Get
    End Property


    Friend ReadOnly Property GetRecentItems(ByVal key As String) As ReadOnlyCollection(Of RibbonListItem)
        Get
            If Me._mruLists.ContainsKey(StringTable.GetString(32842) & key) Then
                Dim rml As RibbonMruList = Me._mruLists(StringTable.GetString(32870) & key)
                Return rml.Items
            Else
                Return New ReadOnlyCollection(Of RibbonListItem)(New List(Of RibbonListItem)())
            End If
        End Get
    End Property

End Class
End Namespace
