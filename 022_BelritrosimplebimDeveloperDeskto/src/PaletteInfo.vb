' Wraps an information panel as a palette module that the desktop host can load, cache and unload.
' The host passes in the model player through SetPlayer. The panel is built lazily, from that
' player plus a reference back to this module, the first time UserControl is read. Load,
' PutIntoCache/TakenFromCache and Unload then forward to the panel's setup, suspend/resume and
' teardown, and the configuration is assembled once on demand.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players

Public Class PaletteInfo
    Implements IPaletteModule
    Implements IWithModuleConfiguration
    Implements ICacheableModule

    Dim WithEvents _modelPlayer As SingleModelPlayer
    Dim _instanceGuid As Guid
    Dim _userControl As controlInfo
    Dim _cfg As ModuleConfiguration

    ''' <summary>
    ''' The type identity is rebuilt from the resource string on every read, so every instance
    ''' reports the same value, unlike InstanceGuid.
    ''' </summary>
    Public ReadOnly Property Guid As Guid Implements IModule.Guid
        Get
            Return New Guid(StringResources.PaletteInfo_Guid)
        End Get
    End Property

    Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
        Get
            ' Generated on first read and then kept, so each module object has one stable identity
            ' for as long as it lives.
            If _instanceGuid = Guid.Empty Then _instanceGuid = Guid.NewGuid
            Return _instanceGuid
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IModule.Name
        Get
            Return StringResources.PaletteInfo_Name
        End Get
    End Property
    Public ReadOnly Property Description As String Implements IModule.Description
        Get
            Return StringResources.PaletteInfo_Description
        End Get
    End Property
    Public ReadOnly Property Image As Drawing.Bitmap Implements IModule.Image
        Get
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' The player is only stored here. A panel that already exists keeps the player it was
    ''' constructed with, so this call must come before the first UserControl read to reach the
    ''' panel.
    ''' </summary>
    Public Sub SetPlayer(player As SingleModelPlayer) Implements IModelPlayerRelated.SetPlayer
        _modelPlayer = player
    End Sub

    Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
        Get
            If _userControl Is Nothing Then _userControl = New controlInfo(_modelPlayer, Me)
            Return _userControl
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load
        ' Going through the property instead of the field means Load also creates the panel if
        ' nothing has read UserControl yet.
        DirectCast(UserControl, controlInfo).SetupControl()
    End Sub

    Public Sub Unload() Implements IPaletteModule.Unload

        ' The guard lets Unload run before any Load, or twice in a row. DisposeControl runs before
        ' Dispose so the panel's own teardown happens while it is still intact.
        If _userControl IsNot Nothing Then
            _userControl.DisposeControl()
            _userControl.Dispose()

        End If
        ' Clearing the field makes a later UserControl read build a fresh panel instead of
        ' returning the disposed one.
        _userControl = Nothing
    End Sub

    Public Sub PutIntoCache() Implements ICacheableModule.PutIntoCache
        ' Caching only suspends the panel and keeps it alive. If no panel was built, there is
        ' nothing to pause or resume.
        If _userControl IsNot Nothing Then _userControl.SuspendControl()
    End Sub

    Public Sub TakenFromCache() Implements ICacheableModule.TakenFromCache
        If _userControl IsNot Nothing Then _userControl.ResumeControl()
    End Sub

    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' Built once with the single global entry from the resources. Later reads return the
            ' same object, so changes made to it persist.
            If _cfg Is Nothing Then
                _cfg = New ModuleConfiguration
                _cfg.Add(StringResources.PaletteInfo_Configuration_Global)
            End If
            Return _cfg
        End Get
    End Property

End Class
