
' Members of Util.Configured.Control that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker

    ''' <summary>
    ''' Stopped and Reset go straight to the restore. Closing, Closed, None and Faulted first
    ''' rebuild the frame, with Faulted releasing its modules before that, and Started saves module
    ''' state. Any other status throws with the status name appended. Every accepted path then
    ''' passes through Restoring, attaches a progress canvas, refreshes the host and ends Restored.
    ''' </summary>
    Friend Function RestorePaletteState() As Boolean
        Select Case Status
            Case DockState.BrokerStatus.Stopped, DockState.BrokerStatus.Reset
            Case DockState.BrokerStatus.Closing, DockState.BrokerStatus.Closed
                PrepareFrame()
                SetFrameEnabled(False)
                ReleaseModules()
                SetModulesActive(False)
                SetLayoutVisible(True)
            Case DockState.BrokerStatus.Started
                PrepareFrame()
                SaveModuleState()
                SetLayoutVisible(True)
            Case DockState.BrokerStatus.None
                PrepareFrame()
                SetModulesActive(False)
                SetLayoutVisible(True)
            Case DockState.BrokerStatus.Faulted
                ReleaseModules()
                PrepareFrame()
                SetModulesActive(False)
                SetLayoutVisible(True)
            Case Else
                Throw New Exception(ResourceStrings.StringTable.GetString(36366) & Status.ToString())
        End Select

        SetState(DockState.BrokerStatus.Restoring)
        AttachPaletteModule(New Belritro.simplebim.Developer.Desktop.Frame.progressCanvas(), False)
        Host.RefreshUI()
        SetState(DockState.BrokerStatus.Restored)

        Return True
    End Function

    ''' <summary>
    ''' Only a Started broker may stop: it moves through Stopping, unloads its modules and ends
    ''' Stopped.
    ''' </summary>
    Friend Function ValidatePaletteLayout() As Boolean
        If Status <> DockState.BrokerStatus.Started Then
            Throw New Exception(ResourceStrings.StringTable.GetString(36710))
        End If

        SetState(DockState.BrokerStatus.Stopping)
        UnloadModules()
        SetState(DockState.BrokerStatus.Stopped)

        Return False
    End Function

    ''' <summary>
    ''' Only a Restored broker may reset; any other status throws before the state changes.
    ''' </summary>
    Friend Sub ResetPaletteLayout()
        If Status = DockState.BrokerStatus.Restored Then
            SetState(DockState.BrokerStatus.Resetting)
            UnloadModules()
            SetState(DockState.BrokerStatus.Reset)
        Else
            Throw New Exception(ResourceStrings.StringTable.GetString(36886))
        End If
    End Sub

    ''' <summary>
    ''' Only the _isBusy flag changes, so suspends do not nest: one resume clears any number of
    ''' suspends.
    ''' </summary>
    Friend Sub SuspendLayoutUpdates()
        _isBusy = True
    End Sub

    Friend Sub ResumeLayoutUpdates()
        _isBusy = False
    End Sub

End Class
End Namespace
