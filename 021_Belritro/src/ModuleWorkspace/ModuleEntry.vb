Imports Infragistics.Win.UltraWinDock

Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Loader
Imports Belritro.simplebim.Developer.Desktop.Workspace

Namespace ModuleWorkspace
''' <summary>
''' This class contains information about a specific window (form) which relates
''' to components created by modules.
''' </summary>
Friend Class ModuleEntry


#Region "Constructors"


    ''' <summary>
    ''' The slot stays 0, so a default entry reports IsFirstSlot as True. Module info and palette
    ''' module stay unset, so GetDisplayName fails until one of them is assigned.
    ''' </summary>
    Friend Sub New()

        ' set default extents
        Me.SetComponentExtents(New WorkspaceComponentExtents())
        ' set default area location
        Me.SetAreaLocation(Nothing)
        ' This class has no setter for the configuration, so this instance stays with the entry
        ' for its whole life and GetConfiguration never returns Nothing.
        _configuration = New ModuleConfiguration()
    End Sub

    Public Sub New(moduleInfo As ModuleInfo,
                   slot As Integer,
                   componentExtents As WorkspaceComponentExtents,
                   areaLocation As WorkspaceAreaLocation,
                   configuration As ModuleConfiguration,
                   name As String)

        ' set the moduleClassInfo
        _moduleInfo = moduleInfo
        ' set the slot
        _slot = slot
        ' set extents
        _componentExtents = componentExtents
        ' set area location
        _areaLocation = areaLocation
        ' set the component module configuration
        _configuration = New ModuleConfiguration()
        ' set the name
        _name = name

        ' This must run after _configuration is assigned, because GetConfiguration returns that
        ' field. The entry keeps its own configuration instance rather than the caller's. A
        ' Nothing configuration argument throws here.
        configuration.Copy(GetConfiguration())
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The name of the component (window)
    ''' </summary>
    ''' <returns></returns>
    Public Function GetName() As String
        Return DirectCast(_name, String)
    End Function

    Public Sub SetName(value As String)
        _name = value
    End Sub

    ''' <summary>
    ''' True if the component (window) has a name
    ''' </summary>
    ''' <returns></returns>
    Public Function HasName() As Boolean
        ' Both Nothing and an empty string count as having no name.
        Return Not String.IsNullOrEmpty(DirectCast(_name, String))
    End Function

    ''' <summary>
    ''' True if the component (window) is in the first slot
    ''' </summary>
    ''' <returns></returns>
    Public Function IsFirstSlot() As Boolean
        ' Slot 0 is the one ModuleEntryList.GetFirstEntry looks up.
        Return _slot = 0
    End Function

    ''' <summary>
    ''' The slot of the component (window)
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSlot() As Integer
        Return _slot
    End Function

    Public Sub SetSlot(value As Integer)
        _slot = value
    End Sub

    ''' <summary>
    ''' The name of the component as given in its palette configuration
    ''' </summary>
    ''' <returns></returns>
    Public Function GetDisplayName() As String

        ' The palette module takes precedence. The module info is only the fallback before a
        ' palette module is assigned.
        If _paletteModule Is Nothing Then

            ' If neither is set, this throws, unlike GetModuleGuid, which returns Guid.Empty.
            Return DirectCast(_moduleInfo, ModuleInfo).Name
        End If

        Return DirectCast(_paletteModule, IModule).Name
    End Function

    ''' <summary>
    ''' The unique guid of the module that has registered the component
    ''' </summary>
    ''' <returns></returns>
    Public Function GetModuleGuid() As Guid

        If _paletteModule Is Nothing Then

            If _moduleInfo Is Nothing Then
                ' Neither source is set, so the empty Guid stands for no module.
                Return Guid.Empty
            End If

            Return DirectCast(_moduleInfo, ModuleInfo).Guid
        End If

        Return DirectCast(_paletteModule, IModule).Guid
    End Function

    Public Function GetInstanceGuid() As Guid
        ' There is no fallback here. This throws unless a palette module has been assigned.
        Return DirectCast(_paletteModule, IPaletteModule).InstanceGuid
    End Function

    ''' <summary>
    ''' The Module Info object related to the parent Module
    ''' </summary>
    ''' <returns></returns>
    Public Function GetModuleInfo() As ModuleInfo
        Return DirectCast(_moduleInfo, ModuleInfo)
    End Function

    Public Sub SetModuleInfo(value As ModuleInfo)
        _moduleInfo = value
    End Sub

    ''' <summary>
    ''' the module that has registered the component
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPaletteModule() As IPaletteModule
        Return DirectCast(_paletteModule, IPaletteModule)
    End Function

    Public Sub SetPaletteModule(value As IPaletteModule)
        _paletteModule = value
    End Sub

    ''' <summary>
    ''' The module options of the component
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetOptions() As Palettes.ModuleOptions
        Return DirectCast(_options, Palettes.ModuleOptions)
    End Function

    Public Sub SetOptions(value As Palettes.ModuleOptions)
        _options = value
    End Sub

    ''' <summary>
    ''' The control pane that holds the screen component
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetDockPane() As DockableControlPane
        Return DirectCast(_dockPane, DockableControlPane)
    End Function

    Public Sub SetDockPane(value As DockableControlPane)
        _dockPane = value
    End Sub

    ''' <summary>
    ''' The info relative to the component extents 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetComponentExtents() As WorkspaceComponentExtents
        Return DirectCast(_componentExtents, WorkspaceComponentExtents)
    End Function

    Public Sub SetComponentExtents(value As WorkspaceComponentExtents)
        _componentExtents = value
    End Sub

    ''' <summary>
    ''' The info relative to the initial dock location of the component
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetAreaLocation() As WorkspaceAreaLocation
        Return _areaLocation
    End Function

    Public Sub SetAreaLocation(value As WorkspaceAreaLocation)
        _areaLocation = value
    End Sub

    ''' <summary>
    ''' The info relative to the component module configuration
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetConfiguration() As ModuleConfiguration
        Return DirectCast(_configuration, ModuleConfiguration)
    End Function

    ''' <summary>
    ''' Keeps the component visibility. If more than one is False one window will be shown
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetIsActive() As Boolean
        Return _isActive
    End Function

    Public Sub SetIsActive(value As Boolean)
        _isActive = value
    End Sub

#End Region

#Region "Member Variables "

    ''' <summary>
    ''' The getters cast these back with DirectCast, which passes Nothing through unchanged.
    ''' </summary>
    Private _moduleInfo As Object
    Private _paletteModule As Object
    Private _options As Object
    Private _dockPane As Object
    Private _slot As Integer
    Private _componentExtents As Object
    Private _areaLocation As WorkspaceAreaLocation
    Private _configuration As Object
    Private _name As Object
    Private _isActive As Boolean

#End Region

End Class
End Namespace
