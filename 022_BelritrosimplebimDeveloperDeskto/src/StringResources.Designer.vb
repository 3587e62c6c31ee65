' Missing from the first commit: the strongly typed class over StringResources.resx, with the
' palette GUIDs, names and configuration key PaletteInfo and paletteSchemaTables read.

<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
Friend Module StringResources

    Private resourceMan As Global.System.Resources.ResourceManager

    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Desktop.Modules.Basic.StringResources", GetType(StringResources).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend ReadOnly Property PaletteInfo_Guid() As String
        Get
            Return ResourceManager.GetString("PaletteInfo_Guid")
        End Get
    End Property

    Friend ReadOnly Property PaletteInfo_Name() As String
        Get
            Return ResourceManager.GetString("PaletteInfo_Name")
        End Get
    End Property

    Friend ReadOnly Property PaletteInfo_Description() As String
        Get
            Return ResourceManager.GetString("PaletteInfo_Description")
        End Get
    End Property

    Friend ReadOnly Property PaletteInfo_Configuration_Global() As String
        Get
            Return ResourceManager.GetString("PaletteInfo_Configuration_Global")
        End Get
    End Property

    Friend ReadOnly Property paletteSchemaTables_Guid() As String
        Get
            Return ResourceManager.GetString("paletteSchemaTables_Guid")
        End Get
    End Property

    Friend ReadOnly Property paletteSchemaTables_Name() As String
        Get
            Return ResourceManager.GetString("paletteSchemaTables_Name")
        End Get
    End Property

    Friend ReadOnly Property paletteSchemaTables_Description() As String
        Get
            Return ResourceManager.GetString("paletteSchemaTables_Description")
        End Get
    End Property
End Module
