Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Desktop.Workspace

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

#Region "PRIVATE FIELDS"

    'Private fields used to store the values of the associated properties.

    Private _clientHandle As Guid




#End Region
#Region "EVENT HANDLERS"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#End Region

#Region "PUBLIC PROPERTIES"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public ReadOnly Property Workspace As ApplicationWorkspace
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Get
            ' DirectCast throws if the application frame's workspace is not an
            ' ApplicationWorkspace.
            Return DirectCast(Me._frame.Workspace, ApplicationWorkspace)
        End Get
    End Property
#End Region

#Region "EVENT RELAY"


#End Region

#Region "UI MANAGEMENT HELPERS"

    Public Sub DisableUI()

        Me._DockFrame_Toolbars_Dock_Area_Top.Enabled = False
        Me.innerStatusBar.Enabled = False

    End Sub

    Public Sub EnableUI()

        Me._DockFrame_Toolbars_Dock_Area_Top.Enabled = True
        Me.innerStatusBar.Enabled = True

    End Sub



#End Region

#Region "OTHER UI MANAGEMENT METHODS"

    Private Sub Me_RibbonTabClick(sender As LateBoundHelpers, e As RibbonTabClickEventArgs) Handles _ribbonManager.RibbonTabClicked
        ' Tab clicks are forwarded only while the workspace is open or fully closed; in any other
        ' status they are dropped.
        If Me.Workspace.WorkspaceIsOpen OrElse Me.Workspace.WorkspaceStatus = WorkspaceStatus.WorkspaceClosed Then
            RaiseEvent RibbonTabClick(Me, e)
        End If
    End Sub


#End Region

End Class
End Namespace
