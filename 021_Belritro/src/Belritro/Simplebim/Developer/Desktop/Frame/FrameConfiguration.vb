' Holds the desktop frame's settings: nested configuration objects, startup choices, version text,
' memory, workspace and cube options. The constructor is Friend, so only code in the same assembly
' can create an instance. It builds each nested configuration and the two sequence collections
' once. Those properties are read-only, so callers change their contents rather than replace them.
' Core and frame version strings are public to read but can only be set through Friend methods.
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Belritro.Simplebim.Developer.Desktop.Frame

  Public Class FrameConfiguration

    Public ReadOnly Property Ribbon As RibbonConfiguration
    Public ReadOnly Property ApplicationStyling As ApplicationStylingConfiguration
    Public ReadOnly Property Log As LogConfiguration
    Public ReadOnly Property LicenseInfo As LicenseConfiguration
    Public ReadOnly Property Modules As ModuleConfiguration
    Public Property StartupOpenFile As String
    Public Property StartupImportFile As String
    Public Property StartupDravaRexequenceGuid As Guid
    Public Property SupressAboutDialogWarnings As Boolean
    Public ReadOnly Property UserUnits As UnitConfiguration
    Public ReadOnly Property StatusBar As StatusBarConfiguration
    Public ReadOnly Property PlatformExtension As PlatformExtension
    ''' <summary>
    ''' Reports an extension only when the PlatformExtension's Name is neither Nothing nor empty.
    ''' PlatformExtension itself is never Nothing here, because the constructor always assigns it.
    ''' </summary>
    Public ReadOnly Property HasPlatformExtension As Boolean
      Get
        Return Not String.IsNullOrEmpty(Me.PlatformExtension.Name)
      End Get
    End Property

    Public Property MinimizeAtStartup As Boolean
    Public Property IsRunningBatchProcess As Boolean
    Public Property FixedFrame As Boolean
    ''' <summary>
    ''' Starts at -1 rather than zero, so code that reads it must allow for this negative value
    ''' until a width is assigned.
    ''' </summary>
    Public Property SplitterBarWidth As Integer = -1
    Public Property ApplicationIcon As Icon
    Public Property ApplicationBitmap As Bitmap
    Public Property ApplicationVersion As Belritro.Simplebim.Developer.Core.Version

    Public Property ApplicationVersionString As String
    Public Property ApplicationCopyright As String
    Public Property ApplicationEnvironmentInfo As String
    ''' <summary>
    ''' Returns Nothing until SetCoreVersion is called.
    ''' </summary>
    Public ReadOnly Property CoreVersion As String
      Get
        Return Me.mCoreVersion
      End Get
    End Property
    ''' <summary>
    ''' Friend, so only the same assembly can set the value that CoreVersion exposes.
    ''' </summary>
    Friend Sub SetCoreVersion(ByVal version As String)
      Me.mCoreVersion = version
    End Sub
    ''' <summary>
    ''' Returns Nothing until SetFrameVersion is called.
    ''' </summary>
    Public ReadOnly Property FrameVersion As String
      Get
        Return Me.mFrameVersion
      End Get
    End Property
    Friend Sub SetFrameVersion(ByVal version As String)
      Me.mFrameVersion = version
    End Sub
    ''' <summary>
    ''' Memory tracking starts on through this initializer. MinimizeMemory is set to False in the
    ''' constructor instead.
    ''' </summary>
    Public Property TrackMemory As Boolean = True
    Public Property MinimizeMemory As Boolean

    Public Property StartupCanvasGuid As Guid
    Public Property DefaultModelViewGuid As Guid
    Public Property DefaultWorkspaceGuidOverride As Guid
    Public Property DefaultWorkspaceConfigurationOverride As Belritro.Simplebim.Developer.Core.ModuleConfiguration

    Public ReadOnly Property DravaRexequences As DravaRexequenceCollection
    Public ReadOnly Property DedravaRexequences As DedravaRexequenceCollection

    Public Property IsFirstStart As Boolean
    Public Property NativeFileFormatExtension As String
    Public Property NativeFileFormatName As String

    Public Property CacheWorkspaces As Boolean
    Public Property UseTransparentProgressDialog As Boolean
    Public Property WorkspaceOpenDelay As Integer

    Public Property BaselineCubeFile As String
    Public Property BaselineCubeLayer As ICubeLayer

    Public Property AskCubeSaveAtShutdown As Boolean
    Public Property ValidateReferencesInCubeStream As Boolean
    Public Property DropInvalidReferencesInCubeStream As Boolean


    Public Property DefaultCubeOpenLayer As ICubeLayer
    Public Property DefaultCubeOpenModelLayer As ICubeModelLayer
    Public Property DefaultCubeMergeLayer As ICubeLayer
    Public Property DefaultCubeSaveLayer As ICubeLayer
    Public Property ReferenceGeometryStorageType As GeometryStorageType

    Public Property CompressCubeFile As Boolean
    Public Property UseCanvasLayoutLogic As Boolean


    ''' <summary>
    ''' Read-only auto-properties can only be assigned here, so this is the one place the nested
    ''' configurations and collections are created. Properties the constructor does not touch keep
    ''' their type defaults: Booleans False, Guids Guid.Empty, and strings, icons and cube layers
    ''' Nothing.
    ''' </summary>
    Friend Sub New()

      Me.Ribbon = New RibbonConfiguration
      Me.ApplicationStyling = New ApplicationStylingConfiguration
      Me.Log = New LogConfiguration
      Me.LicenseInfo = New LicenseConfiguration
      Me.Modules = New ModuleConfiguration
      Me.UserUnits = New UnitConfiguration
      Me.StatusBar = New StatusBarConfiguration
      Me.PlatformExtension = New PlatformExtension

      ' These explicit False assignments match the Boolean default.
      Me.MinimizeMemory = False
      Me.FixedFrame = False
      Me.DravaRexequences = New DravaRexequenceCollection
      Me.DedravaRexequences = New DedravaRexequenceCollection

      ' The native file extension and its description come from the assembly's resources. Callers
      ' may overwrite them afterwards.
      Me.NativeFileFormatExtension = My.Resources.GENERIC_BUILDING_MODEL_FILE_EXTENSION
      Me.NativeFileFormatName = My.Resources.GENERIC_BUILDING_MODEL_FILE_TYPE_DESCRIPTION
      ' Cube files are compressed by default, and reference geometry storage starts at
      ' GeometryStorageType.None.
      Me.CompressCubeFile = True
      Me.ReferenceGeometryStorageType = GeometryStorageType.None
      ' The transparent progress dialog and the canvas layout logic both start enabled.
      Me.UseTransparentProgressDialog = True
      Me.UseCanvasLayoutLogic = True
    End Sub

    ''' <summary>
    ''' These backing fields are private, so the two Friend setters are the only way to change them.
    ''' </summary>
    Private mCoreVersion As String
    Private mFrameVersion As String
  End Class
End Namespace
