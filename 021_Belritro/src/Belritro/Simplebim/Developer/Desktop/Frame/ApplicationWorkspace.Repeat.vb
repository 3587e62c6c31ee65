' Adapts a palette broker's events into the workspace lifecycle and palette-activation events of
' IApplicationWorkspace, keeping a snapshot of the open workspace and the active palette. Each
' handler runs when the broker raises the event named in its Handles clause; it updates the cached
' fields and then raises the matching public event. Init clears all cached state and runs at
' construction and after a close or cancel. Palette changes first raise a deactivation for the
' previously active palette, then an activation for the new one. Floating palettes are added
' through the dock frame given at construction.
Imports Belritro.simplebim.Developer
Imports Belritro.simplebim.Developer.Application
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports Belritro.simplebim.Developer.Desktop.Palette

Imports Infragistics.Win.UltraWinDock
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core
Imports PaletteDocking
Imports PaletteEvents

Namespace Belritro.simplebim.Developer.Desktop.Frame
''' <summary>
''' Represents the integrated standard BIM workspace for simpleBIM.
''' </summary>
Public Class ApplicationWorkspace
    Implements IApplicationWorkspace

#Region " Manager "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can attach the handlers to this broker's
    ''' events.
    ''' </summary>
    Private WithEvents _manager As PaletteInstanceBroker

#End Region

#Region " Events "

    ''' <summary>
    ''' Opening and opened are raised from broker events, and so are closing and closed; canceling
    ''' and canceled report an aborted load. After closed or canceled, all cached state has been
    ''' reset.
    ''' </summary>
    Public Event WorkspaceClosing As IApplicationWorkspace.WorkspaceClosingEventHandler Implements IApplicationWorkspace.WorkspaceClosing

    Public Event WorkspaceClosed As IApplicationWorkspace.WorkspaceClosedEventHandler Implements IApplicationWorkspace.WorkspaceClosed

    Public Event WorkspaceOpening As IApplicationWorkspace.WorkspaceOpeningEventHandler Implements IApplicationWorkspace.WorkspaceOpening

    Public Event WorkspaceOpened As IApplicationWorkspace.WorkspaceOpenedEventHandler Implements IApplicationWorkspace.WorkspaceOpened

    Public Event WorkspaceCanceling As IApplicationWorkspace.WorkspaceCancelingEventHandler Implements IApplicationWorkspace.WorkspaceCanceling

    Public Event WorkspaceCanceled As IApplicationWorkspace.WorkspaceCanceledEventHandler Implements IApplicationWorkspace.WorkspaceCanceled

    Public Event PaletteActivated As IApplicationWorkspace.PaletteActivatedEventHandler Implements IApplicationWorkspace.PaletteActivated

    Public Event PaletteDeactivated As IApplicationWorkspace.PaletteDeactivatedEventHandler Implements IApplicationWorkspace.PaletteDeactivated

    Public Event CanvasActivated As IApplicationWorkspace.CanvasActivatedEventHandler Implements IApplicationWorkspace.CanvasActivated

    Public Event CanvasDeactivated As IApplicationWorkspace.CanvasDeactivatedEventHandler Implements IApplicationWorkspace.CanvasDeactivated

#End Region

#Region " Lifecycle "

    Private _frame As DockFrame

    ''' <summary>
    ''' Both collaborators are stored before Init runs, so the instance starts in the closed state
    ''' with no active palette.
    ''' </summary>
    Friend Sub New(ByVal manager As PaletteInstanceBroker, ByVal frame As DockFrame)

        MyBase.New()

        Me._manager = manager

        Me._frame = frame

        Me.Init()

        'Initialize variables.
        Me._ActivePaletteGuid = Guid.Empty

        Me._ActivePaletteInstanceGuid = Guid.Empty

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets a value indicating whether this <see cref="ApplicationWorkspace" /> is open.
    ''' </summary>
    ''' <value><c>true</c> when this <see cref="ApplicationWorkspace" /> is open; otherwise, <c>false</c>.</value>
    Private _WorkspaceIsOpen As Boolean
    Public ReadOnly Property WorkspaceIsOpen() As Boolean Implements IApplicationWorkspace.WorkspaceIsOpen
        Get
            Return Me._WorkspaceIsOpen
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of this <see cref="ApplicationWorkspace" />.
    ''' </summary>
    ''' <value>The name.</value>
    Private _WorkspaceName As String
    Public ReadOnly Property WorkspaceName() As String Implements IApplicationWorkspace.WorkspaceName
        Get
            Return Me._WorkspaceName
        End Get
    End Property

    ''' <summary>
    ''' Gets a description of this <see cref="ApplicationWorkspace" />.
    ''' </summary>
    ''' <value>The description.</value>
    Private _WorkspaceDescription As String
    Public ReadOnly Property WorkspaceDescription() As String Implements IApplicationWorkspace.WorkspaceDescription
        Get
            Return Me._WorkspaceDescription
        End Get
    End Property

    ''' <summary>
    ''' Gets the GUID of this <see cref="ApplicationWorkspace" />.
    ''' </summary>
    ''' <value>The GUID.</value>
    Private _WorkspaceGuid As Guid
    Public ReadOnly Property WorkspaceGuid() As Guid Implements IApplicationWorkspace.WorkspaceGuid
        Get
            Return Me._WorkspaceGuid
        End Get
    End Property

    ''' <summary>
    ''' Gets the workspace configuration.
    ''' </summary>
    ''' <value>The workspace configuration.</value>
    Private _WorkspaceConfiguration As ReadOnlyModuleConfiguration
    Public ReadOnly Property WorkspaceConfiguration() As ReadOnlyModuleConfiguration Implements IApplicationWorkspace.WorkspaceConfiguration
        Get
            Return Me._WorkspaceConfiguration
        End Get
    End Property

    ''' <summary>
    ''' True only after an opening workspace supplied a configuration through
    ''' IWithModuleConfiguration, and only until Init clears it.
    ''' </summary>
    Public ReadOnly Property WorkspaceHasConfiguration() As Boolean Implements IApplicationWorkspace.WorkspaceHasConfiguration
        Get
            Return Not Me.WorkspaceConfiguration Is Nothing
        End Get
    End Property

#End Region

#Region " Palette Handling "

    ''' <summary>
    ''' Remembers whether the current palette was activated as a canvas, so the next change raises
    ''' the matching deactivation event.
    ''' </summary>
    Private _paletteState As PaletteActivationState

    ''' <summary>
    ''' Converts the string with the Guid constructor, which throws on a null or malformed value,
    ''' and returns the frame's result unchanged.
    ''' </summary>
    Public Function AddFloatingPalette(ByVal guid As String) As Boolean Implements IApplicationWorkspace.AddFloatingPalette

        Return Me._frame.AddFloatingPalette(New Guid(guid))

    End Function

    ''' <summary>
    ''' Gets a value indicating whether this <see cref="ApplicationWorkspace" /> has an active palette.
    ''' </summary>
    ''' <value><c>true</c> when this <see cref="ApplicationWorkspace" /> has an active palette; otherwise, <c>false</c>.</value>
    Public ReadOnly Property HasActivePalette() As Boolean Implements IApplicationWorkspace.HasActivePalette
        Get
            ' Guid.Empty serves as the marker for no active palette, which ResetPaletteState and
            ' the opening handler both set.
            Return Not Me._ActivePaletteGuid.Equals(Guid.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Gets the active palette GUID.
    ''' </summary>
    ''' <value>The active palette GUID.</value>
    ''' <remarks>Returns <c>Guid.Empty</c> if no palette is active.</remarks>
    Private _ActivePaletteGuid As Guid
    Public ReadOnly Property ActivePaletteGuid() As Guid Implements IApplicationWorkspace.ActivePaletteGuid
        Get
            Return Me._ActivePaletteGuid
        End Get
    End Property


    ''' <summary>
    ''' Gets the active palette instance GUID.
    ''' </summary>
    ''' <value>The active palette instance GUID.</value>
    Private _ActivePaletteInstanceGuid As Guid
    Public ReadOnly Property ActivePaletteInstanceGuid() As Guid Implements IApplicationWorkspace.ActivePaletteInstanceGuid
        Get
            Return Me._ActivePaletteInstanceGuid
        End Get
    End Property

#End Region

#Region " Internal Methods "

    ''' <summary>
    ''' Returns the workspace to its closed, empty state. The closed and canceled handlers call it
    ''' after reporting, because reporting reads the workspace name.
    ''' </summary>
    Private Sub Init()

        Me._WorkspaceIsOpen = False

        Me._WorkspaceName = String.Empty

        Me._WorkspaceDescription = String.Empty

        Me._WorkspaceGuid = Guid.Empty

        Me._WorkspaceConfiguration = Nothing

        Me.ResetPaletteState()

    End Sub

    ''' <summary>
    ''' Assigning Nothing sets the activation state to its type's default value. The deactivation
    ''' handler only consults it when a palette GUID is set, so that default matters only if no new
    ''' state has been stored yet.
    ''' </summary>
    Private Sub ResetPaletteState()

        Me._paletteState = Nothing

        Me._ActivePaletteGuid = Guid.Empty

        Me._ActivePaletteInstanceGuid = Guid.Empty

    End Sub

    ''' <summary>
    ''' Runs when the broker raises DockChanging. It copies name, GUID and description from the
    ''' incoming workspace before raising WorkspaceOpening, so listeners already see the new values.
    ''' The open flag stays False until the opened handler runs.
    ''' </summary>
    Private Sub OnManager_WorkspaceOpening(ByVal e As PaletteInstanceBroker, ByVal o As WorkspaceOpeningInternalEventArgs) Handles _manager.DockChanging

        Me._WorkspaceName = o.Workspace.Name

        ' The configuration is replaced only for workspaces implementing IWithModuleConfiguration;
        ' otherwise the field is left as it was, which is Nothing after Init.
        If TypeOf o.Workspace Is IWithModuleConfiguration Then

            Me._WorkspaceConfiguration = CType(o.Workspace, IWithModuleConfiguration).Configuration.AsReadOnly()

        End If

        Me._WorkspaceGuid = o.Workspace.Guid

        ' The active palette is cleared here without raising any deactivation events.
        Me._ActivePaletteGuid = Guid.Empty

        Me._ActivePaletteInstanceGuid = Guid.Empty

        Me._WorkspaceDescription = o.Workspace.Description

        RaiseEvent WorkspaceOpening(Me, New WorkspaceOpeningEventArgs(Me._WorkspaceGuid))

    End Sub

    ''' <summary>
    ''' Runs when the broker raises StateChanged; this is the only place the open flag becomes True.
    ''' </summary>
    Private Sub OnManager_WorkspaceOpened(ByVal e As PaletteInstanceBroker, ByVal o As WorkspaceOpenedEventArgs) Handles _manager.StateChanged

        Me._WorkspaceIsOpen = True

        Core.Application.ReportInformation("Workspace " + Me._WorkspaceName)

        RaiseEvent WorkspaceOpened(Me, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Runs when the broker raises PaneDocked and only forwards the notification; no state changes
    ''' yet.
    ''' </summary>
    Private Sub OnManager_WorkspaceClosing(ByVal e As PaletteInstanceBroker, ByVal o As System.EventArgs) Handles _manager.PaneDocked

        RaiseEvent WorkspaceClosing(Me, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Runs when the broker raises PaneFloated. It reports while the name is still set, then Init
    ''' clears everything before WorkspaceClosed is raised with the broker's own event arguments.
    ''' </summary>
    Private Sub OnManager_WorkspaceClosed(ByVal e As PaletteInstanceBroker, ByVal o As System.EventArgs) Handles _manager.PaneFloated

        Core.Application.ReportInformation("Workspace " + Me._WorkspaceName)

        Me.Init()

        RaiseEvent WorkspaceClosed(Me, o)

    End Sub

    ''' <summary>
    ''' Runs when the broker raises ControlPaneActivated and forwards the broker's arguments
    ''' unchanged.
    ''' </summary>
    Private Sub OnManager_WorkspaceCanceling(ByVal e As PaletteInstanceBroker, ByVal o As System.EventArgs) Handles _manager.ControlPaneActivated

        RaiseEvent WorkspaceCanceling(Me, o)

    End Sub

    ''' <summary>
    ''' Runs when the broker raises Closed. It uses the same report-then-reset order as the closed
    ''' handler, so listeners of WorkspaceCanceled see a cleared workspace.
    ''' </summary>
    Private Sub OnManager_WorkspaceCanceled(ByVal e As PaletteInstanceBroker, ByVal o As System.EventArgs) Handles _manager.Closed

        Core.Application.ReportInformation("Workspace-Laden abgebrochen." + Me._WorkspaceName)

        Me.Init()

        RaiseEvent WorkspaceCanceled(Me, o)

    End Sub

    ''' <summary>
    ''' Swaps the active palette, for example from a canvas to a regular palette. CanvasDeactivated
    ''' is raised first with the old GUIDs. The new source and GUIDs are then stored, and
    ''' PaletteActivated is raised with them. When no palette was active, only the activation event
    ''' is raised.
    ''' </summary>
    Private Sub OnManager_WorkspaceChanged(ByVal e As PaletteInstanceBroker, ByVal o As PaletteModuleEventArgs) Handles _manager.WorkspaceChanged

        Dim args As PaletteEventArgs

        If Me.HasActivePalette Then

            args = New PaletteEventArgs(Me._ActivePaletteGuid, Me._ActivePaletteInstanceGuid)

            ' Uses the stored state of the outgoing palette, not the new event's source, to pick
            ' the deactivation event.
            If Me._paletteState = PaletteActivationState.Canvas Then

                RaiseEvent CanvasDeactivated(Me, args)

            Else

                RaiseEvent PaletteDeactivated(Me, args)

            End If

        End If

        ' The new source is stored before the activation event, so listeners that query this
        ' workspace already see the new palette.
        Me._paletteState = o.GetSource()

        Me._ActivePaletteGuid = o.GetPaletteModule().Guid
        Me._ActivePaletteInstanceGuid = o.GetPaletteModule().InstanceGuid

        args = New PaletteEventArgs(Me._ActivePaletteGuid, Me._ActivePaletteInstanceGuid)

        If o.GetSource() = PaletteActivationState.Canvas Then

            RaiseEvent CanvasActivated(Me, args)

        Else

            RaiseEvent PaletteActivated(Me, args)

        End If

    End Sub

#End Region

End Class
End Namespace
