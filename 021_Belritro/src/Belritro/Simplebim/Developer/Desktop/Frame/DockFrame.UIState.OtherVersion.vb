' Keeps the ribbon and the status bar's model view and workspace panels in step with the active
' model view and the palette broker. Activating a model view swaps the client tabs to that view,
' selects a workset and fills the model view panel; the workspace events fill or empty the
' workspace panel. A workspace status other than ready or saving resets the modified flag, texts,
' progress, selection, tabs and both panels. The public members below pass tab and ribbon
' visibility straight to the ribbon.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Desktop.Workspace

' Members of DockFrame.UIState that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

    Friend WithEvents Manager As PaletteInstanceBroker

    Private Sub OnModelViewActivate(ByVal player As Players.SingleModelPlayer, ByVal e As Players.ModelViewActivateEventArgs)

        ' The old tabs are removed under the previous handle before it is replaced by the new
        ' view's id.
        Ribbon.RemoveClientTabs(Me._clientHandle)
        Me._clientHandle = Me.ModelPlayer.ActiveModelView.Id
        Me.Configuration.SetActiveModelView(Me._clientHandle)

        ' A view using the default ribbon gets the default tabs even if it has its own; a view
        ' with neither gets no client tabs.
        If Me.ModelPlayer.ActiveModelView.UsesDefaultRibbon Then
            Ribbon.AddDefaultClientTabs(Me.ModelPlayer.ActiveModelView, Me.ModelPlayer.ActiveModelView.DefaultRibbonTabs)
            Ribbon.UpdateClientTabs(Me._clientHandle, False)
        ElseIf Me.ModelPlayer.ActiveModelView.HasRibbonTabs Then
            Ribbon.AddClientTabs(Me.ModelPlayer.ActiveModelView, Me.ModelPlayer.ActiveModelView.RibbonTabs)
            Ribbon.UpdateClientTabs(Me._clientHandle, False)
        End If

        Ribbon.SetMinimized(False)
        Me.UpdateRibbonState()

        'select appropriate workset
        If Me.Configuration.InitialWorkspace = Guid.Empty Then
            ' An empty configured initial workspace lets the view's own initial workspace and
            ' worksets decide; otherwise the configured ones override the view.
            Me.Manager.SelectWorkset(Me.ModelPlayer.ActiveModelView.InitialWorkspace, Me.ModelPlayer.ActiveModelView.Worksets)
        Else
            Me.Manager.SelectWorkset(Me.Configuration.InitialWorkspace, Me.Configuration.Worksets)
        End If

        If e.SelectTab Then
            Ribbon.SelectClientTab()
        End If

        ' The panel is filled and shown only if the info bar allows it.
        If Me.Configuration.InfoBar.ShowModelView Then
            Dim panel = Me.innerStatusBar.Panels("POP_MODEL_VIEWS")
            panel.Text = Me.ModelPlayer.ActiveModelView.Name
            panel.ToolTipText = Me.ModelPlayer.ActiveModelView.Description
            panel.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the current view's client tabs under the existing handle, with the same
    ''' default-first rule, leaving workset and status bar alone.
    ''' </summary>
    Public Sub ReloadModelViewRibbonTabs()

        Ribbon.RemoveClientTabs(Me._clientHandle)

        If ModelPlayer.ActiveModelView.UsesDefaultRibbon Then
            Ribbon.AddDefaultClientTabs(Me.ModelPlayer.ActiveModelView, Me.ModelPlayer.ActiveModelView.DefaultRibbonTabs)
            Ribbon.UpdateClientTabs(Me._clientHandle, False)
        ElseIf Me.ModelPlayer.ActiveModelView.HasRibbonTabs Then
            Ribbon.AddClientTabs(Me.ModelPlayer.ActiveModelView, Me.ModelPlayer.ActiveModelView.RibbonTabs)
            Ribbon.UpdateClientTabs(Me._clientHandle, False)
        End If

    End Sub

    Private Sub Me_WorkspaceOpened(sender As PaletteInstanceBroker, e As WorkspaceOpenedEventArgs)

        If Me.Configuration.InfoBar.ShowWorkspace Then
            Dim panel = Me.innerStatusBar.Panels("POP_WORKSPACE")
            panel.Text = e.Workspace.Title
            panel.ToolTipText = e.Workspace.Description
            panel.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Empties the workspace panel's texts but leaves its visibility as it was.
    ''' </summary>
    Private Sub Me_WorkspaceClosed(sender As PaletteInstanceBroker, e As EventArgs)

        Me.innerStatusBar.Panels("POP_WORKSPACE").Text = String.Empty
        Me.innerStatusBar.Panels("POP_WORKSPACE").ToolTipText = String.Empty

    End Sub


    Friend Sub OnWorkspaceStateChanged()

        ' Ready and saving leave the UI untouched; every other status clears it.
        Dim status As WorkspaceStatus = Me.Manager.Status

        If status = WorkspaceStatus.WorkspaceReady Then
            Exit Sub
        End If

        If status = WorkspaceStatus.SavingWorkspace Then
            Exit Sub
        End If

        Me.Manager.SetModified(False)
        Me.SetStatusText(String.Empty)
        Me.SetProgressText(String.Empty)
        Me.ResetProgress()
        Me.Manager.ClearSelection()

        Ribbon.SetClientTabsVisible(False)
        Ribbon.ClearClientTabs()
        Ribbon.ShowHomeTab(False)
        Ribbon.HideApplicationTabs()

        Dim modelViewPanel = Me.innerStatusBar.Panels("POP_MODEL_VIEWS")
        modelViewPanel.Text = String.Empty
        modelViewPanel.ToolTipText = String.Empty
        modelViewPanel.Visible = False

        Dim workspacePanel = Me.innerStatusBar.Panels("POP_WORKSPACE")
        workspacePanel.Text = String.Empty
        workspacePanel.ToolTipText = String.Empty
        workspacePanel.Visible = False

    End Sub

    Public Sub HideRibbon()
        Me.RibbonArea.Visible = False
    End Sub


    Public Sub ShowRibbon()
        Me.RibbonArea.Visible = True
    End Sub

    ''' <summary>
    ''' These tab methods return the ribbon's result for the given key.
    ''' </summary>
    Public Function EnableRibbonTab(ByVal key As String) As Boolean
        Return Ribbon.EnableTab(key)
    End Function

    Public Function DisableRibbonTab(ByVal key As String) As Boolean
        Return Ribbon.DisableTab(key)
    End Function

    Public Function HideRibbonTab(ByVal key As String) As Boolean
        Return Ribbon.HideTab(key)
    End Function

    Public Function ShowRibbonTab(ByVal key As String) As Boolean
        Return Ribbon.ShowTab(key)
    End Function

    Public Sub HideRibbonHomeTab()
        Ribbon.ShowHomeTab(False)
    End Sub
    Public Sub ShowRibbonHomeTab()
        Ribbon.ShowHomeTab(True)
    End Sub

    Public Sub HideRibbonApplicationTabs()
        Ribbon.HideApplicationTabs()
    End Sub

    Public Sub ShowRibbonApplicationTabs()
        Ribbon.ShowApplicationTabs()
    End Sub

End Class
End Namespace
