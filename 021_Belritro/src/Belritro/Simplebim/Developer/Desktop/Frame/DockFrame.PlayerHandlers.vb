' Resolves requests raised by the cube player and the model player, and fills status bar panels
' from status bar tools. The import and export handlers fill in every value the request leaves
' undefined, then pass the call to the built-in functions. A missing file name becomes an empty
' string, and a missing sequence becomes the configuration's default. A missing model view becomes
' the configured default for import, or the active view's model view for export. A workspace
' request goes straight to the workspace manager.
Imports System.Collections.ObjectModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DN
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.StatusBar
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports System.Runtime.CompilerServices
Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

#Region "Fields"


#End Region

#Region "Events"



    Private Sub _cubePlayer_ModelImportRequested(sender As CubePlayer, e As ImportModelFileRequestEventArgs) Handles _cubePlayer.ImportModelFromFileRequested
        Dim fullFilename As String
        Dim controlSequence As DravaRexequence
        Dim dataModelViewId As Guid

        If e.FileNameIsDefined Then
            fullFilename = e.FileName
        Else
            fullFilename = String.Empty
        End If


        If e.DravaRexequenceGuidIsDefined Then
            ' The cast selects the KeyedCollection indexer, which looks the sequence up by its
            ' Guid key. A Guid that is not in the collection raises a KeyNotFoundException.
            controlSequence = CType(Me.Configuration.DravaRexequences, KeyedCollection(Of Guid, DravaRexequence))(e.DravaRexequenceGuid)
        Else
            controlSequence = Me.Configuration.DravaRexequences.DefaultDravaRexequence
        End If

        If e.ModelViewGuidIsDefined Then
            dataModelViewId = e.ModelViewGuid
        Else
            dataModelViewId = Me.Configuration.DefaultModelViewGuid
        End If

        ' The event args' cubifier configuration is passed through as it is, with no default
        ' substituted.
        Me.BuiltInFunctions.ImportModelFromFile(fullFilename, controlSequence, dataModelViewId, e.CubifierConfiguration)
    End Sub

    Private Sub _cubePlayer_ModelExportRequested(sender As CubePlayer, e As ExportModelToFileRequestEventArgs) Handles _cubePlayer.ExportModelToFileRequested
        Dim dataModelView As ModelView
        Dim fullFilename As String
        Dim dedravaRexequence As DedravaRexequence

        If e.ModelView IsNot Nothing Then
            dataModelView = e.ModelView
        Else
            ' This fallback needs the model player to have an active model view.
            dataModelView = Me.ModelPlayer.ActiveModelView.ModelView
        End If

        If e.FileNameIsDefined Then
            fullFilename = e.FileName
        Else
            fullFilename = String.Empty
        End If

        If e.DedravaRexequenceGuidIsDefined Then
            ' This is a key lookup by Guid, as in the import handler, so an unknown Guid throws
            ' rather than falling back to the default.
            dedravaRexequence = CType(Me.Configuration.DedravaRexequences, KeyedCollection(Of Guid, DedravaRexequence))(e.DedravaRexequenceGuid)
        Else
            dedravaRexequence = Me.Configuration.DedravaRexequences.DefaultDedravaRexequence
        End If

        Me.BuiltInFunctions.ExportModelToFile(dataModelView, fullFilename, dedravaRexequence)
    End Sub

    Private Sub SingleModelPlayer_OpenWorkspaceRequested(sender As SingleModelPlayer, e As OpenWorkspaceRequestEventArgs) Handles _modelPlayer.OpenWorkspaceRequested
        ' No defaults are applied here, so the workspace Guid and configuration are used exactly
        ' as the request gives them.
        Me._workspaceManager.LoadWorkspace(e.WorkspaceGuid, e.Configuration)
    End Sub

#End Region


#Region "Licensing"


#End Region

    Private Sub SetStatusBarPanel(ByVal key As String, ByVal statusBarTool As StatusBarToolBase)
        Dim statusBarControl As StatusBarControl

        ' A Nothing tool collapses the panel to a fixed width of 0 instead of setting Visible to
        ' False. Tools of other StatusBarToolBase types leave the panel untouched.
        If statusBarTool Is Nothing Then

            Me.innerStatusBar.Panels.Item(key).SizingMode = PanelSizingMode.Fixed
            Me.innerStatusBar.Panels.Item(key).Width = 0

        ElseIf TypeOf statusBarTool Is StatusBarControl Then

            statusBarControl = CType(statusBarTool, StatusBarControl)
            Me.innerStatusBar.Panels.Item(key).Control = statusBarControl.Control

            ' A width of 0 or more is used as given. For example, 120 with WidthIsAdjustable
            ' becomes a Spring panel starting at 120, and without it a fixed panel of 120. A
            ' negative width gives Automatic sizing and the width is ignored.
            If statusBarControl.Width >= 0 Then
                Me.innerStatusBar.Panels.Item(key).Width = statusBarControl.Width
                If statusBarControl.WidthIsAdjustable Then
                    Me.innerStatusBar.Panels.Item(key).SizingMode = PanelSizingMode.Spring
                Else
                    Me.innerStatusBar.Panels.Item(key).SizingMode = PanelSizingMode.Fixed
                End If
            Else
                Me.innerStatusBar.Panels.Item(key).SizingMode = PanelSizingMode.Automatic
            End If

            ' Only the control branch sets Visible.
            Me.innerStatusBar.Panels.Item(key).Visible = True

        End If


    End Sub

End Class
End Namespace
