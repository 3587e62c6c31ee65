' Enables, disables and shows or hides the frame's toolbar and ribbon controls, and forwards
' ribbon tab clicks only while a workspace is open. Ribbon tab visibility goes through the ribbon
' manager's try-methods, whose Boolean result is passed back to the caller. The status reset does
' nothing while the workspace broker is busy or closing. Otherwise it clears the modified flag,
' calls the workspace helpers, turns off the ribbon and empties and hides the two core status
' panels.
Imports Belritro.simplebim.Developer.CoreUI.Runtime
Imports Belritro.simplebim.Developer.Runtime
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar
Imports Belritro.simplebim.Developer.CoreUI.Ribbon
Imports Belritro.simplebim.Developer.Runtime.Common
Imports Belritro.simplebim.Developer.Runtime.Model
Imports Belritro.simplebim.Developer.Desktop.Common
Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both the quick access toolbar and the toolbars manager are switched off, and EnableUI turns
    ''' both back on.
    ''' </summary>
    Public Sub DisableUI()
        Me.ultraQuickAccessToolbar.Enabled = False
        Me.ultraToolbarsManager.Enabled = False
    End Sub

    Public Sub EnableUI()
        Me.ultraQuickAccessToolbar.Enabled = True
        Me.ultraToolbarsManager.Enabled = True
    End Sub

    Public Sub HideRibbon()
        SetToolbarsVisible(Me.ultraQuickAccessToolbar, False)
    End Sub

    Public Sub ShowRibbon()
        SetToolbarsVisible(Me.ultraQuickAccessToolbar, True)
    End Sub

    Public Function EnableRibbonTab(key As String) As Boolean
        Return GetRibbonManager().TryShowTab(key)
    End Function

    Public Function DisableRibbonTab(key As String) As Boolean
        Return GetRibbonManager().TryHideTab(key)
    End Function

#Region " Ribbon Click Events Dispatcher "

    ''' <summary>
    ''' Clicks that arrive while no workspace is open are dropped rather than queued, so
    ''' RibbonTabClick subscribers never receive them.
    ''' </summary>
    Private Sub OnRibbonTabClick(sender As App.RibbonState.LateBoundHelpers, e As RibbonTabClickEventArgs)
        If IsWorkspaceOpen(GetDockWorkspace(Me)) Then
            RaiseEvent RibbonTabClick(Me, e)
        End If
    End Sub
#End Region

#Region " Collection Functions "

    Friend Sub UpdateStatusPanels()
        ' The early return for Busy or Closing keeps this reset from running while the broker is
        ' still at work.
        Select Case GetWorkspaceState(ReadWorkspaceManager(Me))
            Case DockState.BrokerStatus.Busy, DockState.BrokerStatus.Closing
                Return
        End Select

        SetWorkspaceModified(ReadWorkspaceManager(Me), False)
        InvokeOpenWorkspaceFile(Me, String.Empty)
        InvokeImportFile(Me, String.Empty)
        InvokeReloadWorkspace(Me)
        IsWorkspaceModified(ReadWorkspaceManager(Me))
        ' The ribbon is disabled, cleared and deactivated first, and ApplyRibbonChanges is called
        ' only after those three steps.
        SetRibbonEnabled(InvokeResolveWorkspace(Me), False)
        ClearActiveRibbon(InvokeResolveWorkspace(Me))
        SetRibbonActive(InvokeResolveWorkspace(Me), False)
        ApplyRibbonChanges(InvokeResolveWorkspace(Me))

        ' The panel is emptied and hidden but stays in the Panels collection under its key.
        Dim statusP As UltraStatusPanel = Me.ultraStatusBar.Panels("Core.Command")
        statusP.Text = String.Empty
        statusP.ToolTipText = ""
        statusP.Visible = False
        statusP = Nothing

        Dim engineP As UltraStatusPanel = Me.ultraStatusBar.Panels("Core.Engine")
        engineP.Text = String.Empty
        engineP.ToolTipText = ""
        engineP.Visible = False
        engineP = Nothing
    End Sub
#End Region

End Class
End Namespace
