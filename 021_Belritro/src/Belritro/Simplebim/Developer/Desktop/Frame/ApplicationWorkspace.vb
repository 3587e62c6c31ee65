' Tracks the state of the currently open workspace and the selected palette for the desktop frame,
' and republishes both through the IApplicationWorkspace events. The PaletteInstanceBroker drives
' everything: its events arrive through the Handles clauses below, which copy the workspace
' identity and configuration into fields, report a status message and raise the matching public
' event. Open and close status is read live from the broker, while name, description, guid,
' configuration and active palette are cached here. ResetOnClose clears that cache after a close
' or a canceled open. Palette selection pairs a deactivation of the previous palette with an
' activation of the new one.
Imports Belritro.Simplebim.Developer.Desktop.Workspace

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Public Class ApplicationWorkspace
        Implements IApplicationWorkspace

        ''' <summary>
        ''' Declared WithEvents so that assigning it in the constructor attaches every Handles
        ''' clause below to this broker instance.
        ''' </summary>
        Private WithEvents _manager As PaletteInstanceBroker
        Private _frame As DockFrame
        Private _workspaceName As String
        Private _workspaceDescription As String
        Private _workspaceGuid As Guid
        Private _workspaceConfiguration As Core.ModuleConfiguration
        ''' <summary>
        ''' Holds the source reported when the current palette was selected, so the later
        ''' deactivation can choose between CanvasDeactivated and PaletteDeactivated.
        ''' </summary>
        Private _activePaletteStatus As PaletteActivationState
        Private _activePaletteGuid As Guid
        Private _activePaletteInstanceGuid As Guid

        ''' <summary>
        ''' The broker and frame are stored as given, and the cached workspace and palette state
        ''' starts cleared, so HasActivePalette is False and WorkspaceHasConfiguration is False
        ''' until the broker raises events.
        ''' </summary>
        Friend Sub New(manager As PaletteInstanceBroker, frame As DockFrame)
            Me._manager = manager
            Me._frame = frame
            Me.ResetOnClose()
            Me._activePaletteGuid = Guid.Empty
            Me._activePaletteInstanceGuid = Guid.Empty
        End Sub

#Region " Events "

        Public Event BeforeWorkspaceOpening As IApplicationWorkspace.BeforeWorkspaceOpeningEventHandler _
            Implements IApplicationWorkspace.BeforeWorkspaceOpening

        Public Event WorkspaceClosing As IApplicationWorkspace.WorkspaceClosingEventHandler _
            Implements IApplicationWorkspace.WorkspaceClosing

        Public Event WorkspaceClosed As IApplicationWorkspace.WorkspaceClosedEventHandler _
            Implements IApplicationWorkspace.WorkspaceClosed

        Public Event WorkspaceOpening As IApplicationWorkspace.WorkspaceOpeningEventHandler _
            Implements IApplicationWorkspace.WorkspaceOpening

        Public Event WorkspaceOpened As IApplicationWorkspace.WorkspaceOpenedEventHandler _
            Implements IApplicationWorkspace.WorkspaceOpened

        Public Event WorkspaceCanceling As IApplicationWorkspace.WorkspaceCancelingEventHandler _
            Implements IApplicationWorkspace.WorkspaceCanceling

        Public Event WorkspaceCanceled As IApplicationWorkspace.WorkspaceCanceledEventHandler _
            Implements IApplicationWorkspace.WorkspaceCanceled

        Public Event PaletteActivated As IApplicationWorkspace.PaletteActivatedEventHandler _
            Implements IApplicationWorkspace.PaletteActivated

        Public Event PaletteDeactivated As IApplicationWorkspace.PaletteDeactivatedEventHandler _
            Implements IApplicationWorkspace.PaletteDeactivated

        Public Event CanvasActivated As IApplicationWorkspace.CanvasActivatedEventHandler _
            Implements IApplicationWorkspace.CanvasActivated

        Public Event CanvasDeactivated As IApplicationWorkspace.CanvasDeactivatedEventHandler _
            Implements IApplicationWorkspace.CanvasDeactivated

#End Region

#Region " Properties and Members "

        ''' <summary>
        ''' Clears every cached value tied to the workspace. The close and cancel handlers call it
        ''' after reporting the old name and before raising their public event, so subscribers
        ''' already see the cleared values.
        ''' </summary>
        Private Sub ResetOnClose()
            Me._workspaceGuid = Guid.Empty
            Me._workspaceName = String.Empty
            Me._workspaceDescription = String.Empty
            Me._workspaceConfiguration = Nothing
            Me.ResetOnCloseCanvas()
        End Sub

        Private Sub ResetOnCloseCanvas()
            Me._activePaletteGuid = Guid.Empty
            Me._activePaletteInstanceGuid = Guid.Empty
            ' NotLoaded is not Canvas, so a later deactivation with this status would be raised
            ' as PaletteDeactivated.
            Me._activePaletteStatus = PaletteActivationState.NotLoaded
        End Sub

        Public ReadOnly Property WorkspaceIsOpen As Boolean _
            Implements IApplicationWorkspace.WorkspaceIsOpen
            Get
                ' With no broker the workspace counts as closed instead of throwing; otherwise it
                ' is open only when the broker reports WorkspaceOpen.
                Return If(Me._manager Is Nothing, False, _
                          Me._manager.WorkspaceStatus = WorkspaceStatus.WorkspaceOpen)
            End Get
        End Property

        Public ReadOnly Property WorkspaceStatus As WorkspaceStatus _
            Implements IApplicationWorkspace.WorkspaceStatus
            Get
                Return If(Me._manager Is Nothing, WorkspaceStatus.WorkspaceClosed, Me._manager.WorkspaceStatus)
            End Get
        End Property

        Public ReadOnly Property WorkspaceName As String _
            Implements IApplicationWorkspace.WorkspaceName
            Get
                Return Me._workspaceName
            End Get
        End Property

        Public ReadOnly Property WorkspaceDescription As String _
            Implements IApplicationWorkspace.WorkspaceDescription
            Get
                Return Me._workspaceDescription
            End Get
        End Property

        Public ReadOnly Property WorkspaceGuid As Guid _
            Implements IApplicationWorkspace.WorkspaceGuid
            Get
                Return Me._workspaceGuid
            End Get
        End Property

        Public ReadOnly Property WorkspaceConfiguration As Core.ReadOnlyModuleConfiguration _
            Implements IApplicationWorkspace.WorkspaceConfiguration
            Get
                ' Callers always get a configuration object: with none stored, a read-only view of
                ' a new empty ModuleConfiguration is returned. Use WorkspaceHasConfiguration to
                ' tell that case apart from a real one.
                If (Me._workspaceConfiguration Is Nothing) Then Return (New Core.ModuleConfiguration).AsReadOnly
                Return Me._workspaceConfiguration.AsReadOnly
            End Get
        End Property

        Public ReadOnly Property WorkspaceHasConfiguration As Boolean _
            Implements IApplicationWorkspace.WorkspaceHasConfiguration
            Get
                Return Me._workspaceConfiguration IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Only acts while the broker reports the workspace open. It passes the cached guid and
        ''' configuration back to the broker, and the configuration may be Nothing when the
        ''' workspace had none.
        ''' </summary>
        Public Sub ReloadCurrentWorkspace() _
            Implements IApplicationWorkspace.ReloadCurrentWorkspace
            If (Me.WorkspaceIsOpen) Then
                Me._manager.LoadWorkspace(Me._workspaceGuid, Me._workspaceConfiguration)
            End If
        End Sub

        ''' <summary>
        ''' The text must parse as a Guid; Guid's constructor throws on Nothing or a malformed
        ''' string before the frame is called.
        ''' </summary>
        Public Function AddFloatingPalette(guid As String) As Boolean
            Return Me._frame.AddFloatingPalette(New Guid(guid))
        End Function

        Public ReadOnly Property HasActivePalette As Boolean Implements IApplicationWorkspace.HasActivePalette
            Get
                ' Only the palette guid decides this; the instance guid and the stored status are
                ' not checked.
                Return Not Me._activePaletteGuid.Equals(Guid.Empty)
            End Get
        End Property

        Public ReadOnly Property ActivePaletteGuid As Guid Implements IApplicationWorkspace.ActivePaletteGuid
            Get
                Return Me._activePaletteGuid
            End Get
        End Property

        Public ReadOnly Property ActivePaletteInstanceGuid As Guid Implements IApplicationWorkspace.ActivePaletteInstanceGuid
            Get
                Return Me._activePaletteInstanceGuid
            End Get
        End Property

#End Region

#Region " External Access "



#End Region

#Region " Event Handlers of _manager "

#Region " Open "

        ''' <summary>
        ''' The broker's arguments are passed through unchanged, so handlers share the same object
        ''' the broker raised.
        ''' </summary>
        Private Sub _manager_BeforeOpeningWorkspace(sender As PaletteInstanceBroker, e As BeforeOpeningWorkspaceEventArgs) Handles _manager.BeforeOpeningWorkspace
            RaiseEvent BeforeWorkspaceOpening(Me, e)
        End Sub

        Private Sub _manager_OnOpeningWorkspace(sender As PaletteInstanceBroker, e As WorkspaceOpeningInternalEventArgs) _
            Handles _manager.DockChanging
            ' Clearing the palette guids makes HasActivePalette False, so the first palette
            ' selected in the new workspace raises no deactivation for a palette from the previous
            ' one.
            Me._activePaletteGuid = Guid.Empty
            Me._activePaletteInstanceGuid = Guid.Empty
            Me._workspaceGuid = e.Workspace.Guid
            Me._workspaceName = e.Workspace.Name
            Me._workspaceDescription = e.Workspace.Description
            ' The configuration is only replaced when the workspace supports one. Otherwise the
            ' field keeps its previous value, which is Nothing after any ResetOnClose.
            If (TypeOf e.Workspace Is Core.IWithModuleConfiguration) Then
                Me._workspaceConfiguration = CType(e.Workspace, Core.IWithModuleConfiguration).Configuration
            End If
            RaiseEvent WorkspaceOpening(Me, New WorkspaceOpeningEventArgs(Me._workspaceGuid))
        End Sub

        Private Sub _manager_WorkspaceOpened(sender As PaletteInstanceBroker, e As WorkspaceOpenedEventArgs) _
            Handles _manager.StateChanged
            ' The localized text is used as a format string with the workspace name as its first
            ' argument.
            Core.Application.ReportInformation(String.Format(Core.Localization.Language.GetString(23008), Me._workspaceName))
            RaiseEvent WorkspaceOpened(Me, New EventArgs)
        End Sub

        Private Sub _manager_WorkspaceClosing(sender As PaletteInstanceBroker, e As EventArgs) Handles _manager.PaneDocked
            RaiseEvent WorkspaceClosing(Me, New EventArgs)
        End Sub

        Private Sub _manager_WorkspaceClosed(sender As PaletteInstanceBroker, e As EventArgs) Handles _manager.PaneFloated
            ' The message is built before ResetOnClose runs, because the reset empties the name it
            ' appends.
            Core.Application.ReportInformation(Core.Localization.Language.GetString(23056) & Me._workspaceName)
            Me.ResetOnClose()
            RaiseEvent WorkspaceClosed(Me, e)
        End Sub

        Private Sub _manager_CancelingWorkspaceOpening(sender As PaletteInstanceBroker, e As EventArgs) _
            Handles _manager.ControlPaneActivated
            RaiseEvent WorkspaceCanceling(Me, e)
        End Sub

        Private Sub _manager_WorkspaceOpeningCanceled(sender As PaletteInstanceBroker, e As EventArgs) _
            Handles _manager.Closed
            ' Same order as a close: report with the cached name, reset the cached state, then
            ' raise the public event.
            Core.Application.ReportInformation(Core.Localization.Language.GetString(23098) & Me._workspaceName)
            Me.ResetOnClose()
            RaiseEvent WorkspaceCanceled(Me, e)
        End Sub
#End Region

#Region " Palette Event Handlers "

        ''' <summary>
        ''' The deactivation event for the previous palette is picked from the visibility stored
        ''' when that palette was selected, not from the new selection. A palette that was Canvas
        ''' is reported through CanvasDeactivated, any other through PaletteDeactivated.
        ''' </summary>
        Private Sub _manager_PaletteSelected(sender As PaletteInstanceBroker, e As PaletteEvents.PaletteModuleEventArgs) _
            Handles _manager.WorkspaceChanged
            Dim args As PaletteEventArgs
            If (Me.HasActivePalette) Then
                ' The frame's selection is cleared before listeners hear about the deactivation.
                Me._frame.SelectPalette(Nothing)
                args = New PaletteEventArgs(Me._activePaletteGuid, Me._activePaletteInstanceGuid)
                Select Case Me._activePaletteStatus
                    Case PaletteActivationState.Canvas
                        RaiseEvent CanvasDeactivated(Me, args)
                    Case Else
                        RaiseEvent PaletteDeactivated(Me, args)
                End Select
            End If
            ' Status and both guids are replaced before any activation event is raised, so
            ' handlers reading ActivePaletteGuid see the new palette. The casts throw if the
            ' module does not implement Core.IModule or IPaletteModule.
            Me._activePaletteStatus = e.GetSource()
            Me._activePaletteGuid = CType(e.GetPaletteModule(), Core.IModule).Guid
            Me._activePaletteInstanceGuid = CType(e.GetPaletteModule(), IPaletteModule).InstanceGuid
            ' Example: if the previous palette was selected as Canvas and the new one comes with
            ' another source, CanvasDeactivated is raised first with the old guids, then
            ' PaletteActivated with the new guids.
            args = New PaletteEventArgs(Me._activePaletteGuid, Me._activePaletteInstanceGuid)
            ' Activation follows the same rule: Canvas raises CanvasActivated, every other status
            ' raises PaletteActivated.
            Select Case e.GetSource()
                Case PaletteActivationState.Canvas
                    RaiseEvent CanvasActivated(Me, args)
                Case Else
                    RaiseEvent PaletteActivated(Me, args)
            End Select
        End Sub

#End Region

#End Region

    End Class

End Namespace
