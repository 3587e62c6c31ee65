' Exposes a schema tables panel as a palette module for the desktop host. EnsureControl is the one
' place the panel is created, lazily, from the stored model player. UserControl, Load and
' Configuration all go through it, so any of them may be the call that builds the panel. Unload
' tears the panel down and drops both the panel and the player, so the host must supply a player
' again before the panel is rebuilt.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players

Public Class paletteSchemaTables
    Implements IPaletteModule
    Implements IWithModuleConfiguration

    Private _modelPlayer As SingleModelPlayer
    Private _instanceGuid As Guid
    Private _userControl As controlSchemaTables
    Private _unloading As Boolean

    ''' <summary>
    ''' Visible within the assembly. The panel captures whatever player SetPlayer last stored, which
    ''' is Nothing before SetPlayer is called and after Unload.
    ''' </summary>
    Friend Function EnsureControl() As controlSchemaTables
        If _userControl Is Nothing Then _userControl = New controlSchemaTables(_modelPlayer)
        Return _userControl
    End Function

    Public ReadOnly Property Guid As Guid Implements IModule.Guid
        Get
            Return New Guid(StringResources.paletteSchemaTables_Guid)

        End Get
    End Property

    ''' <summary>
    ''' Generated on first read and then kept for this object's lifetime.
    ''' </summary>
    Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
        Get
            If _instanceGuid = Nothing Then _instanceGuid = Guid.NewGuid
            Return _instanceGuid
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IModule.Name
        Get
            Return StringResources.paletteSchemaTables_Name
        End Get
    End Property


    Public ReadOnly Property Description As String Implements IModule.Description
        Get
            Return StringResources.paletteSchemaTables_Description
        End Get
    End Property


    Public ReadOnly Property Image As Drawing.Bitmap Implements IModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public Sub SetPlayer(modelPlayer As SingleModelPlayer) Implements IModelPlayerRelated.SetPlayer
        _modelPlayer = modelPlayer
    End Sub

    Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
        Get
            Return EnsureControl()
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load
        EnsureControl.LoadStyles()
    End Sub

    Public Sub Unload() Implements IPaletteModule.Unload
        With _userControl
            ' Skips the panel's teardown when the panel was never built or is already disposed, so
            ' Unload can run repeatedly.
            If Not (_userControl Is Nothing) Then
                If Not (_userControl.IsDisposed) Then
                    _userControl.DisposeControl()
                End If
            End If

            ' Clearing both fields means a later EnsureControl builds a new panel with whatever
            ' player is set by then.
            _modelPlayer = Nothing
            _userControl = Nothing
        End With
        _unloading = True
    End Sub

    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' The configuration lives on the panel, so reading it forces the panel into existence.
            Return EnsureControl.Configuration

        End Get
    End Property
End Class
