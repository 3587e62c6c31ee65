' Runs the main frame's shutdown sequence when the form closes. A close with no reason can first
' be vetoed by FrameClosingForNoReason listeners. On a user close, the user may be asked to save a
' modified cube. FrameClosing listeners then get their chance to cancel. Only after every veto
' point has passed are the broker state, the cube and the desktop addons told that the application
' is closing.
Imports Belritro.simplebim.Developer.Core.Licensing
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports DataCube = Belritro.simplebim.Developer.Core.DataCube
Imports DesktopLoader = Belritro.simplebim.Developer.Desktop.Loader
Imports RuntimeLoader = Belritro.simplebim.Developer.Core.Runtime.Loader

Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits Form


#Region "Field"

#End Region

#Region "Event"

#End Region

#Region "Event Handlers"

    Private Sub HandleFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.None Then

            Dim noReasonArgs As New FrameClosingEventArgs(e.CloseReason, True, False)
            RaiseEvent FrameClosingForNoReason(Me, noReasonArgs)

            If noReasonArgs.Cancel Then
                e.Cancel = True
            End If
        End If

        If e.Cancel Then Exit Sub

        '   Ask for saving the cube if it was modified.
        If Configuration.AskCubeSaveAtShutdown AndAlso
           e.CloseReason = CloseReason.UserClosing AndAlso
           _workspaceManager.GetState() = DockState.BrokerStatus.Modified Then
            ' If SaveModifiedCube returns False, the close is cancelled and no later step runs.
            e.Cancel = Not BuiltInFunctions.SaveModifiedCube()
        End If

        If e.Cancel Then Exit Sub

        Dim closingArgs As FrameClosingEventArgs
        ' Only a user close is cancellable. For example, if a listener sets Cancel during a system
        ' shutdown, CanCancel is False, so the check below ignores the request and closing
        ' continues.
        If e.CloseReason = CloseReason.UserClosing Then
            closingArgs = New FrameClosingEventArgs(e.CloseReason, True, False)
        Else
            closingArgs = New FrameClosingEventArgs(e.CloseReason, False, False)
        End If
        RaiseEvent FrameClosing(Me, closingArgs)

        If closingArgs.CanCancel And closingArgs.Cancel Then

            e.Cancel = True

            Exit Sub
        End If

        ' The closing state is set only while the broker is working or holds unsaved changes.
        If _workspaceManager.GetState() = DockState.BrokerStatus.Working Or
           _workspaceManager.GetState() = DockState.BrokerStatus.Modified Then
            ' Closing is set only after all cancellation checks, so a vetoed close leaves the
            ' broker state unchanged.
            _workspaceManager.SetState(DockState.BrokerStatus.Closing)
        End If

        Cube.ApplicationClosing()

        '   Unload desktop addons.
        For Each addonInfo As DesktopLoader.ModuleInfo In ModuleLoader.DesktopAddonInfoCollection(False)
            ' Every addon instance must implement IDesktopAddonModule, or this cast throws
            ' InvalidCastException.
            CType(addonInfo.GetInstance(), IDesktopAddonModule).ApplicationClose()
        Next
    End Sub


#End Region

#Region "Overrides"


#End Region

End Class
End Namespace
