' Extends the core module loader so that each inspected type implementing the desktop palette,
' workspace or add-on interface is instantiated, wrapped in a ModuleInfo and stored in one of
' three collections. Later lookups find an info by its guid string in those collections and return
' it as a read-only snapshot, as a single info, or as a module built by the info's GetInstance.
' GetModuleInfo checks the core kinds before the desktop ones. Palette lookups by guid honour the
' Enabled flag, while workspace and add-on existence checks only test that the guid is present.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader

Namespace Loader
Public Class ModuleLoader : Inherits Core.Runtime.Loader.ModuleLoader

    ''' <summary>
    ''' Each of the three collections is filled only by LoadExtensions and indexed by the guid
    ''' string the lookups below pass in; disabled infos stay in them and are filtered out when
    ''' read.
    ''' </summary>
    Private _paletteInfoCollection As ModuleInfoCollection = New ModuleInfoCollection()
    Private _workspaceInfoCollection As ModuleInfoCollection = New ModuleInfoCollection()
    Private _desktopAddonInfoCollection As ModuleInfoCollection = New ModuleInfoCollection()

#Region "Overrides"

    ''' <summary>
    ''' Called with one candidate type. The three interface tests are independent, so a type
    ''' implementing several interfaces is instantiated and registered once per interface. The
    ''' shared timer is reset for each match, so each report shows only that module's time.
    ''' moduleLoaded is set True on any match and left untouched otherwise, so a value the caller
    ''' set earlier is kept.
    ''' </summary>
    Protected Overrides Sub LoadExtensions(ByVal type As Type, ByVal moduleLoadTimer As Core.Stopwatch, ByVal fileName As String, ByVal assemblyVersion As Core.Version, ByRef moduleLoaded As Boolean)

        Dim palette As IPaletteModule = Nothing
        Dim info As ModuleInfo = Nothing
        ' The interface is matched by its full name string, so moving or renaming the interface
        ' stops these types from being recognised without any compile error.
        If type.GetInterface("Belritro.Simplebim.Developer.Desktop.IPaletteModule") IsNot Nothing Then
            moduleLoadTimer.Reset()
            moduleLoadTimer.Start()
            'Generate palette instance
            palette = CType(Activator.CreateInstance(type), IPaletteModule)
            'Create info
            info = New ModuleInfo(palette, fileName, assemblyVersion)
            'Set module loaded
            moduleLoaded = True
            _paletteInfoCollection.Add(info)
            'Dispose palette
            If TypeOf palette Is System.Windows.Forms.UserControl Then
                palette.UserControl.Dispose()
            End If
            palette = Nothing
            moduleLoadTimer.Stop()
            Core.Application.ReportInformation(String.Format("Palette module {0} loaded in {1}", info.Name, moduleLoadTimer.ToString()))
        End If
        If type.GetInterface("Belritro.Simplebim.Developer.Desktop.Workspace.IWorkspaceModule") IsNot Nothing Then

            moduleLoadTimer.Reset()
            moduleLoadTimer.Start()
            'Generate workspace instance and create info
            info = New ModuleInfo(CType(Activator.CreateInstance(type), Workspace.IWorkspaceModule), fileName, assemblyVersion)
            'Set module loaded
            moduleLoaded = True
            _workspaceInfoCollection.Add(info)
            moduleLoadTimer.Stop()
            Core.Application.ReportInformation(String.Format("Workspace module {0} loaded in {1}", info.Name, moduleLoadTimer.ToString()))
        End If
        If type.GetInterface("Belritro.Simplebim.Developer.Desktop.IDesktopAddonModule") IsNot Nothing Then

            moduleLoadTimer.Reset()
            moduleLoadTimer.Start()
            'Generate addon instance and create info
            info = New ModuleInfo(CType(Activator.CreateInstance(type), IDesktopAddonModule), fileName, assemblyVersion)
            'Set module loaded
            moduleLoaded = True
            _desktopAddonInfoCollection.Add(info)
            moduleLoadTimer.Stop()
            Core.Application.ReportInformation(String.Format("Desktop addon module {0} loaded in {1}", info.Name, moduleLoadTimer.ToString()))
        End If
    End Sub

    ''' <summary>
    ''' Searches the kinds in a fixed order and returns the first hit, so a guid registered as both
    ''' a layer and a palette yields the layer info. The palette test goes through PaletteExists, so
    ''' a disabled palette falls through to the workspace test and, failing that, gives Nothing.
    ''' </summary>
    Public Function GetModuleInfo(ByVal guid As Guid) As Core.Runtime.Loader.ModuleInfo
        'Find module
        Dim info As Core.Runtime.Loader.ModuleInfo
        If Me.CubifierExists(guid) Then
            info = Me.GetCubifierInfo(guid)

        ElseIf Me.DecubifierExists(guid) Then
            info = Me.GetDecubifierInfo(guid)

        ElseIf Me.LayerExists(guid) Then
            info = Me.GetLayerInfo(guid)

        ElseIf Me.TemplateExists(guid) Then
            info = Me.GetTemplateInfo(guid)

        ElseIf Me.ModelViewExists(guid) Then
            info = Me.GetModelViewInfo(guid)

        ElseIf Me.PaletteExists(guid) Then
            'Find palette module
            info = Me.GetPaletteInfo(guid)

        ElseIf Me.WorkspaceExists(guid) Then
            info = Me.GetWorkspaceInfo(guid)

        Else : info = Nothing

        End If
        Return info
    End Function

#End Region

#Region "Palette modules"

    ''' <summary>
    ''' Only enabled palettes are returned by default; pass True to include disabled ones.
    ''' </summary>
    ReadOnly Property PaletteInfoCollection(Optional ByVal includeDisabled As Boolean = False) As ObjectModel.ReadOnlyCollection(Of ModuleInfo)
        Get
            Return GetModuleInfoCollection(Me._paletteInfoCollection, includeDisabled)
        End Get
    End Property

    Function GetPaletteInfo(ByVal guid As Guid) As ModuleInfo
        Dim inf As ModuleInfo
        If Me.PaletteExists(guid) Then
            inf = CType(Me._paletteInfoCollection(guid.ToString()), ModuleInfo)
        Else : inf = Nothing
        End If
        Return inf
    End Function

    ''' <summary>
    ''' On False the ByRef argument keeps whatever value the caller passed in; it is not set to
    ''' Nothing.
    ''' </summary>
    Function TryGetPaletteInfo(ByVal guid As Guid, ByRef palette As ModuleInfo) As Boolean
        Dim success As Boolean
        If Me.PaletteExists(guid) Then
            palette = CType(Me._paletteInfoCollection(guid.ToString), ModuleInfo)
            success = True
        Else : success = False
        End If
        Return success
    End Function

    Public ReadOnly Property PaletteExists(ByVal guid As Guid) As Boolean
        Get
            ' AndAlso keeps the indexer from being reached for a guid that was never registered,
            ' and a palette that is present but disabled counts as absent.
            Return Me._paletteInfoCollection.Contains(guid.ToString()) AndAlso CType(Me._paletteInfoCollection(guid.ToString()), ModuleInfo).Enabled
        End Get
    End Property

    ''' <summary>
    ''' Unlike the info lookups, this keys the collection through GetGuidString rather than
    ''' guid.ToString. It returns Nothing for an unknown or disabled palette; otherwise the instance
    ''' from GetInstance is given the player before the caller receives it.
    ''' </summary>
    Function GetPalette(ByVal guid As Guid, ByVal player As Players.SingleModelPlayer) As IPaletteModule
        Dim paletteInfo As ModuleInfo
        If Me._paletteInfoCollection.Contains(Me.GetGuidString(guid)) Then
            paletteInfo = CType(Me._paletteInfoCollection(Me.GetGuidString(guid)), ModuleInfo)
        Else : Return Nothing
        End If
        Dim paletteModule As IPaletteModule
        If paletteInfo.Enabled Then
            paletteModule = CType(paletteInfo.GetInstance(), IPaletteModule)
            paletteModule.SetPlayer(player)
        Else : Return Nothing
        End If
        Return paletteModule
    End Function

#End Region

#Region "Workspace modules"

    ReadOnly Property WorkspaceInfoCollection(Optional ByVal includeDisabled As Boolean = False) As ObjectModel.ReadOnlyCollection(Of ModuleInfo)
        Get
            Return GetModuleInfoCollection(Me._workspaceInfoCollection, includeDisabled)
        End Get
    End Property

    Function GetWorkspaceInfo(ByVal guid As Guid) As ModuleInfo
        Dim inf As ModuleInfo
        If Me.WorkspaceExists(guid) Then
            inf = CType(Me._workspaceInfoCollection(guid.ToString()), ModuleInfo)
        Else : inf = Nothing
        End If
        Return inf
    End Function

    Public ReadOnly Property WorkspaceExists(ByVal guid As Guid) As Boolean
        Get
            ' Unlike PaletteExists, this ignores Enabled, so GetWorkspaceInfo and GetWorkspace
            ' also return disabled workspaces.
            Return Me._workspaceInfoCollection.Contains(guid.ToString())
        End Get
    End Property

    Function GetWorkspace(ByVal guid As Guid) As Workspace.IWorkspaceModule
        Dim workspaceModule As Workspace.IWorkspaceModule
        If Me._workspaceInfoCollection.Contains(Me.GetGuidString(guid)) Then
            workspaceModule = CType(CType(Me._workspaceInfoCollection(Me.GetGuidString(guid)), ModuleInfo).GetInstance(), Workspace.IWorkspaceModule)
        Else : workspaceModule = Nothing
        End If
        Return workspaceModule
    End Function

#End Region

#Region "DesktopAddon modules"

    ReadOnly Property DesktopAddonInfoCollection(Optional ByVal includeDisabled As Boolean = False) As ObjectModel.ReadOnlyCollection(Of ModuleInfo)
        Get
            Return GetModuleInfoCollection(Me._desktopAddonInfoCollection, includeDisabled)
        End Get
    End Property

    Function GetDesktopAddonInfo(ByVal guid As Guid) As ModuleInfo
        Dim inf As ModuleInfo
        If Me.DesktopAddonExists(guid) Then
            inf = CType(Me._desktopAddonInfoCollection(guid.ToString()), ModuleInfo)
        Else : inf = Nothing
        End If
        Return inf
    End Function

    Public ReadOnly Property DesktopAddonExists(ByVal guid As Guid) As Boolean
        Get
            ' As with workspaces, only presence is tested, so disabled add-ons are still returned
            ' by GetDesktopAddonInfo and GetDesktopAddon.
            Return Me._desktopAddonInfoCollection.Contains(guid.ToString())
        End Get
    End Property

    Function GetDesktopAddon(ByVal guid As Guid) As IDesktopAddonModule
        Dim desktopAddon As IDesktopAddonModule
        If Me._desktopAddonInfoCollection.Contains(Me.GetGuidString(guid)) Then
            desktopAddon = CType(CType(Me._desktopAddonInfoCollection(Me.GetGuidString(guid)), ModuleInfo).GetInstance(), IDesktopAddonModule)
        Else : desktopAddon = Nothing
        End If
        Return desktopAddon
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Both branches copy the infos into a new list, so a collection returned earlier does not
    ''' change when LoadExtensions adds more infos later. For example, three infos with one disabled
    ''' give three items when includeDisabled is True and two when it is False, in the collection's
    ''' enumeration order.
    ''' </summary>
    Private Function GetModuleInfoCollection(ByVal collection As ModuleInfoCollection, ByVal includeDisabled As Boolean) As ObjectModel.ReadOnlyCollection(Of ModuleInfo)
        Dim result As ObjectModel.ReadOnlyCollection(Of ModuleInfo)
        If includeDisabled Then
            ' The collection holds the desktop infos under the core info type: a snapshot of them, as
            ' the filtered branch below returns.
            result = New ObjectModel.ReadOnlyCollection(Of ModuleInfo)(collection.Cast(Of ModuleInfo)().ToList())
        Else
            Dim enabledInfos As New List(Of ModuleInfo)
            For Each item As ModuleInfo In collection
                If item.Enabled Then
                    enabledInfos.Add(item)
                End If
            Next
            result = enabledInfos.AsReadOnly()
        End If
        Return result
    End Function

#End Region

End Class
End Namespace
