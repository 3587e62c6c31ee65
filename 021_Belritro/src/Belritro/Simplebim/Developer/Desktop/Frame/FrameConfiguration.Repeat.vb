' Holds the settings a desktop frame starts with, as one changeable object: startup behaviour,
' application identity, memory flags, frame layout, native file format, and the default cube
' layers and flags used when cube files are opened, merged, saved and streamed. The Friend
' constructor runs InitializeDefaults first and then assigns a fixed set of fields, so those
' assignments replace whatever InitializeDefaults left in them. Sub-configurations such as ribbon,
' styling, log, license, modules, units and status bar are created in the constructor and exposed
' only through getters, so callers change them in place. Most other properties are plain get/set
' pairs over private fields with no validation; CoreVersion and FrameVersion are written only
' through Friend setter methods.
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Layers



Namespace Belritro.simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Represents an Application Runtime configuration
    ''' </summary>
    Partial Public Class FrameConfiguration


#Region " Members "

        Private m_ApplicationAssemblyName As String

        ''' <summary>
        ''' Backs ApplicationBitmap; stored and returned as the same reference with no copy or
        ''' disposal here.
        ''' </summary>
        Private m_ApplicationAssemblyBitmap As Bitmap
        ''' <summary>
        ''' Backs ApplicationIcon, kept as given in the same way as the bitmap.
        ''' </summary>
        Private m_ApplicationAssemblyIcon As Icon

        ''' <summary>
        ''' Backs ApplicationVersion, a Core.Version value, separate from the FrameVersion string.
        ''' </summary>
        Private m_ApplicationAssemblyVersion As Core.Version
        ''' <summary>
        ''' Backs ApplicationVersionString; nothing here derives it from the Core.Version field, so
        ''' the two can disagree.
        ''' </summary>
        Private m_ApplicationAssemblyVersionInformation As String

        Private m_ApplicationAssemblyCopyright As String
        Private m_ApplicationAssemblyEnvironmentInformation As String


        ''' <summary>
        ''' Written only through SetCoreVersion, so only code in this assembly can change it.
        ''' </summary>
        Private m_CoreVersion As String
        ''' <summary>
        ''' Despite its name, this backs FrameVersion and is set through SetFrameVersion;
        ''' ApplicationVersion reads m_ApplicationAssemblyVersion instead.
        ''' </summary>
        Private m_ApplicationVersion As String

        ''' <summary>
        ''' Backs TrackMemory; the constructor sets it to True directly on the field.
        ''' </summary>
        Private m_TrackMemory As Boolean
        ''' <summary>
        ''' Backs MinimizeMemory, which is unrelated to the startup-minimize flag m_Minimize.
        ''' </summary>
        Private m_MinimizeMemory As Boolean

        ''' <summary>
        ''' Backs StartupCanvasGuid; the constructor does not assign it.
        ''' </summary>
        Private m_StartupCanvasGuid As Guid
        Private m_DefaultModelViewGuid As Guid

        ''' <summary>
        ''' Created in the constructor and handed out by DravaRexequences.
        ''' </summary>
        Private m_DefaultRuntimeDravaRexequences As DravaRexequenceCollection
        Private m_DefaultRuntimeDedravaRexequences As DedravaRexequenceCollection

        ''' <summary>
        ''' Backs IsRunningBatchProcess.
        ''' </summary>
        Private m_RunningBatchProcess As Boolean

        Private m_FirstStart As Boolean

        ''' <summary>
        ''' FixedFrame and SplitterBarWidth are both frame-layout settings but are stored
        ''' independently; neither setter reads the other.
        ''' </summary>
        Private m_FixedFrame As Boolean
        Private m_SplitterBarWidth As Int32

        ''' <summary>
        ''' Backs CacheWorkspaces, not a property with a matching name.
        ''' </summary>
        Private m_ModelCacheActive As Boolean

        'hack/POC
        Private m_Minimize As Boolean

        ''' <summary>
        ''' Backs NativeFileFormatExtension, which the constructor sets to "cube" with no leading
        ''' dot.
        ''' </summary>
        Private m_NativeFileFormatExtension As String
        Private m_NativeFileFormatName As String

        Private m_UseTransparentProgressDialog As Boolean
        ''' <summary>
        ''' Backs WorkspaceOpenDelay; no unit or range is enforced here.
        ''' </summary>
        Private m_WorkspaceOpenDelay As Integer

        ''' <summary>
        ''' Baseline file name and baseline layer are separate fields and are not kept in step by
        ''' this class.
        ''' </summary>
        Private m_BaselineCubeFileName As String
        Private m_BaselineCubeLayer As ICubeLayer

        Private m_AskCubeSaveAtShutdown As Boolean

        ''' <summary>
        ''' Validation and dropping of invalid references are two independent flags; nothing here
        ''' requires one to be set before the other.
        ''' </summary>
        Private m_ValidateReferencesInCubeStream As Boolean
        Private m_DropInvalidReferencesInCubeStream As Boolean

        ''' <summary>
        ''' Default layers for open, merge and save start with whatever InitializeDefaults or the
        ''' type default leaves, because the constructor assigns none of them.
        ''' </summary>
        Private m_DefaultCubeOpenLayer As ICubeLayer
        Private m_DefaultCubeOpenModelLayer As ICubeModelLayer

        Private m_DefaultCubeMergeLayer As ICubeLayer
        Private m_DefaultCubeSaveLayer As ICubeLayer

        ''' <summary>
        ''' Backs ReferenceGeometryStorageType, which the constructor sets to JSON.
        ''' </summary>
        Private m_ReferenceGeometryStorageType As ReferenceGeometry.GeometryStorageType

        Private m_CompressCubeFile As Boolean

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Friend, so only code inside this assembly can create a configuration.
        ''' </summary>
        Friend Sub New()

            ' Runs before every assignment below, so any field it sets that is also assigned
            ' afterwards ends up with the value given here.
            InitializeDefaults(Me)
            ' Set after InitializeDefaults so that -1 is the starting width whatever that call
            ' left in the field.
            m_SplitterBarWidth = -1

            ' The sub-configuration properties have no setters, so these instances are the ones
            ' every caller receives and changes.
            m_Ribbon = New RibbonConfiguration
            m_ApplicationStyling = New ApplicationStylingConfiguration
            m_Log = New LogConfiguration
            m_LicenseInfo = New LicenseConfiguration
            m_Modules = New ModuleConfiguration
            m_UserUnits = New UnitConfiguration
            m_StatusBar = New StatusBarConfiguration
            m_PlatformExtension = New PlatformExtension

            ' Assigned on the field while the next two lines go through their property setters;
            ' those setters only store the value, so the result is the same.
            m_TrackMemory = True
            MinimizeMemory = False
            FixedFrame = False

            ' The collections start empty; DravaRexequences and DedravaRexequences hand out
            ' these same instances, so additions made through them stay on the configuration.
            m_DefaultRuntimeDravaRexequences = New DravaRexequenceCollection
            m_DefaultRuntimeDedravaRexequences = New DedravaRexequenceCollection

            ' Stored without a dot, so code that builds a file name from it must add the separator
            ' itself.
            NativeFileFormatExtension = "cube"
            NativeFileFormatName = ""
            ' Compression is on by default; callers must turn it off explicitly.
            CompressCubeFile = True
            ' Assigned on the field, the same as going through ReferenceGeometryStorageType, whose
            ' setter only stores.
            m_ReferenceGeometryStorageType = ReferenceGeometry.GeometryStorageType.JSON
            UseTransparentProgressDialog = True

        End Sub

#End Region

#Region " Properties "

        Private m_Ribbon As RibbonConfiguration

        ''' <summary>
        ''' Returns the same instance on every call, so settings changed on it persist on this
        ''' configuration.
        ''' </summary>
        Public ReadOnly Property Ribbon As RibbonConfiguration
            Get
                Return m_Ribbon
            End Get

        End Property


        Private m_ApplicationStyling As ApplicationStylingConfiguration

        Public ReadOnly Property ApplicationStyling As ApplicationStylingConfiguration
            Get
                Return m_ApplicationStyling
            End Get
        End Property

        Private m_Log As LogConfiguration

        Public ReadOnly Property Log As LogConfiguration
            Get
                Return m_Log
            End Get
        End Property


        Private m_LicenseInfo As LicenseConfiguration

        Public ReadOnly Property LicenseInfo As LicenseConfiguration
            Get
                Return m_LicenseInfo
            End Get

        End Property

        Private m_Modules As ModuleConfiguration

        Public ReadOnly Property Modules As ModuleConfiguration
            Get
                Return m_Modules
            End Get

        End Property

        ''' <summary>
        ''' Defines the file opened at startup
        ''' </summary>
        ''' <value>String</value>
        Public Property StartupOpenFile As String

        ''' <summary>
        ''' Auto-implemented, like the neighbouring startup properties; the constructor does not
        ''' assign it.
        ''' </summary>
        Public Property StartupImportFile As String

        Public Property StartupDravaRexequenceGuid As Guid

        Public Property SupressAboutDialogWarnings As Boolean

        Private m_UserUnits As UnitConfiguration

        ''' <summary>
        ''' Same instance on every call; units are changed on it, not replaced.
        ''' </summary>
        Public ReadOnly Property UserUnits As UnitConfiguration
            Get
                Return m_UserUnits
            End Get

        End Property

        Private m_StatusBar As StatusBarConfiguration

        Public ReadOnly Property StatusBar As StatusBarConfiguration
            Get
                Return m_StatusBar

            End Get

        End Property

        Private m_PlatformExtension As PlatformExtension

        Public ReadOnly Property PlatformExtension As PlatformExtension
            Get
                Return m_PlatformExtension

            End Get

        End Property

        ''' <summary>
        ''' True only when the platform extension's Name is neither Nothing nor empty; the object
        ''' itself is created in the constructor, so the check is on its name rather than on whether
        ''' it exists.
        ''' </summary>
        Public ReadOnly Property HasPlatformExtension As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_PlatformExtension.Name)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes m_Minimize, not m_MinimizeMemory; the two flags are unrelated.
        ''' </summary>
        Public Property MinimizeAtStartup As Boolean
            Get
                Return m_Minimize
            End Get
            Set(value As Boolean)
                m_Minimize = value
            End Set

        End Property

        ''' <summary>
        ''' Indicates batch processing at startup
        ''' </summary>
        ''' <value>Boolean value</value>
        Public Property IsRunningBatchProcess As Boolean
            Get
                Return m_RunningBatchProcess
            End Get
            Set(ByVal value As Boolean)
                m_RunningBatchProcess = value
            End Set
        End Property

        Public Property FixedFrame As Boolean
            Get
                Return m_FixedFrame
            End Get
            Set(ByVal value As Boolean)
                m_FixedFrame = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates the thickness of splitter bars
        ''' </summary>
        ''' <value>Int32 value</value>
        Public Property SplitterBarWidth As Int32
            Get
                Return m_SplitterBarWidth
            End Get
            Set(ByVal value As Int32)
                m_SplitterBarWidth = value
            End Set
        End Property


        Public Property ApplicationIcon As Icon

            Get
                Return m_ApplicationAssemblyIcon
            End Get
            Set(ByVal value As Icon)
                m_ApplicationAssemblyIcon = value
            End Set

        End Property



        Public Property ApplicationBitmap As Bitmap

            Get
                Return m_ApplicationAssemblyBitmap
            End Get
            Set(ByVal value As Bitmap)
                m_ApplicationAssemblyBitmap = value
            End Set

        End Property


        ''' <summary>
        ''' Holds a Core.Version, while ApplicationVersionString and FrameVersion are separate
        ''' strings; setting one does not update the others.
        ''' </summary>
        Public Property ApplicationVersion As Core.Version

            Get
                Return m_ApplicationAssemblyVersion
            End Get
            Set(ByVal value As Core.Version)
                m_ApplicationAssemblyVersion = value
            End Set

        End Property

        Public Property ApplicationVersionString As String

            Get
                Return m_ApplicationAssemblyVersionInformation
            End Get
            Set(ByVal value As String)
                m_ApplicationAssemblyVersionInformation = value
            End Set

        End Property

        Public Property ApplicationCopyright As String

            Get
                Return m_ApplicationAssemblyCopyright
            End Get
            Set(ByVal value As String)
                m_ApplicationAssemblyCopyright = value
            End Set

        End Property

        Public Property ApplicationEnvironmentInfo As String

            Get
                Return m_ApplicationAssemblyEnvironmentInformation
            End Get
            Set(ByVal value As String)
                m_ApplicationAssemblyEnvironmentInformation = value
            End Set

        End Property

        ''' <summary>
        ''' Read-only from outside; the value comes from SetCoreVersion.
        ''' </summary>
        Public ReadOnly Property CoreVersion As String
            Get
                Return m_CoreVersion
            End Get

        End Property

        ''' <summary>
        ''' Friend setter for CoreVersion; no formatting or null check is done on the value.
        ''' </summary>
        Friend Sub SetCoreVersion(ByVal value As String)
            m_CoreVersion = value
        End Sub

        Public ReadOnly Property FrameVersion As String
            Get
                Return m_ApplicationVersion
            End Get

        End Property

        ''' <summary>
        ''' Friend setter for FrameVersion; it writes m_ApplicationVersion, which ApplicationVersion
        ''' does not read.
        ''' </summary>
        Friend Sub SetFrameVersion(ByVal value As String)
            m_ApplicationVersion = value
        End Sub

        ''' <summary>
        ''' Starts True from the constructor; the setter stores without side effects.
        ''' </summary>
        Public Property TrackMemory As Boolean
            Get
                Return m_TrackMemory
            End Get
            Set(ByVal value As Boolean)
                m_TrackMemory = value
            End Set

        End Property

        Public Property MinimizeMemory As Boolean
            Get
                Return m_MinimizeMemory
            End Get
            Set(ByVal value As Boolean)
                m_MinimizeMemory = value
            End Set

        End Property


        Public Property StartupCanvasGuid As Guid
            Get
                Return m_StartupCanvasGuid
            End Get
            Set(ByVal value As Guid)
                m_StartupCanvasGuid = value
            End Set

        End Property

        Public Property DefaultModelViewGuid As Guid
            Get
                Return m_DefaultModelViewGuid
            End Get
            Set(ByVal value As Guid)
                m_DefaultModelViewGuid = value
            End Set

        End Property


        Public ReadOnly Property DravaRexequences As DravaRexequenceCollection
            Get
                Return m_DefaultRuntimeDravaRexequences

            End Get

        End Property

        ''' <summary>
        ''' Returns the same collection the constructor created, so additions through it stay on
        ''' this configuration.
        ''' </summary>
        Public ReadOnly Property DedravaRexequences As DedravaRexequenceCollection
            Get
                Return m_DefaultRuntimeDedravaRexequences

            End Get

        End Property


        ''' <summary>
        ''' A plain flag; this class never sets it itself.
        ''' </summary>
        Public Property IsFirstStart As Boolean
            Get
                Return m_FirstStart
            End Get
            Set(ByVal value As Boolean)
                m_FirstStart = value
            End Set
        End Property


        Public Property NativeFileFormatExtension As String
            Get
                Return m_NativeFileFormatExtension
            End Get
            Set(value As String)
                m_NativeFileFormatExtension = value
            End Set
        End Property

        Public Property NativeFileFormatName As String
            Get
                Return m_NativeFileFormatName
            End Get
            Set(value As String)
                m_NativeFileFormatName = value
            End Set
        End Property

        ''' <summary>
        ''' The name differs from its field m_ModelCacheActive; both refer to the same stored flag.
        ''' </summary>
        Public Property CacheWorkspaces As Boolean
            Get
                Return m_ModelCacheActive
            End Get
            Set(ByVal value As Boolean)
                m_ModelCacheActive = value
            End Set
        End Property

        Public Property UseTransparentProgressDialog As Boolean
            Get
                Return m_UseTransparentProgressDialog
            End Get
            Set(value As Boolean)
                m_UseTransparentProgressDialog = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given, so zero and negative values pass through unchanged to whatever reads
        ''' them.
        ''' </summary>
        Public Property WorkspaceOpenDelay() As Integer
            Get
                Return m_WorkspaceOpenDelay
            End Get
            Set(ByVal value As Integer)
                m_WorkspaceOpenDelay = value
            End Set

        End Property

        ''' <summary>
        ''' Only the file name is kept here; it is not checked or loaded by this class.
        ''' </summary>
        Public Property BaselineCubeFile As String
            Get
                Return m_BaselineCubeFileName
            End Get
            Set(value As String)
                m_BaselineCubeFileName = value
            End Set
        End Property

        Public Property BaselineCubeLayer As ICubeLayer
            Get
                Return m_BaselineCubeLayer
            End Get
            Set(value As ICubeLayer)
                m_BaselineCubeLayer = value
            End Set

        End Property

        ''' <summary>
        ''' Indicates if the frame should prompt to save the current cube file
        ''' </summary>
        ''' <value>Boolean value</value>
        Public Property AskCubeSaveAtShutdown As Boolean
            Get
                Return m_AskCubeSaveAtShutdown
            End Get
            Set(ByVal value As Boolean)
                m_AskCubeSaveAtShutdown = value
            End Set
        End Property


        ''' <summary>
        ''' Enables reference validation when streaming cube files
        ''' </summary>
        ''' <value>Boolean value</value>
        Public Property ValidateReferencesInCubeStream As Boolean
            Get
                Return m_ValidateReferencesInCubeStream
            End Get
            Set(ByVal value As Boolean)
                m_ValidateReferencesInCubeStream = value
            End Set
        End Property

        ''' <summary>
        ''' Drops invalid references when streaming cube files
        ''' </summary>
        ''' <value>Boolean value</value>
        Public Property DropInvalidReferencesInCubeStream As Boolean
            Get
                Return m_DropInvalidReferencesInCubeStream
            End Get
            Set(ByVal value As Boolean)
                m_DropInvalidReferencesInCubeStream = value
            End Set
        End Property


        ''' <summary>
        ''' Stored without checks, so Nothing is accepted and returned to callers as is.
        ''' </summary>
        Public Property DefaultCubeOpenLayer As ICubeLayer
            Get
                Return m_DefaultCubeOpenLayer
            End Get
            Set(ByVal value As ICubeLayer)
                m_DefaultCubeOpenLayer = value
            End Set
        End Property


        ''' <summary>
        ''' Indicated the cube layer containing the default
        ''' model view geometry filtering definitions
        ''' </summary>
        ''' <value>ICubeModelLayer</value>
        Public Property DefaultCubeOpenModelLayer As ICubeModelLayer
            Get
                Return m_DefaultCubeOpenModelLayer
            End Get
            Set(ByVal value As ICubeModelLayer)
                m_DefaultCubeOpenModelLayer = value
            End Set
        End Property

        ''' <summary>
        ''' Stored without checks, like the open and save layers.
        ''' </summary>
        Public Property DefaultCubeMergeLayer As ICubeLayer
            Get
                Return m_DefaultCubeMergeLayer
            End Get
            Set(ByVal value As ICubeLayer)
                m_DefaultCubeMergeLayer = value
            End Set
        End Property

        Public Property DefaultCubeSaveLayer As ICubeLayer
            Get
                Return m_DefaultCubeSaveLayer
            End Get
            Set(ByVal value As ICubeLayer)
                m_DefaultCubeSaveLayer = value
            End Set

        End Property

        Public Property ReferenceGeometryStorageType As ReferenceGeometry.GeometryStorageType
            Get
                Return m_ReferenceGeometryStorageType
            End Get
            Set(ByVal value As ReferenceGeometry.GeometryStorageType)
                m_ReferenceGeometryStorageType = value
            End Set

        End Property

        ''' <summary>
        ''' Starts True from the constructor; the setter only stores.
        ''' </summary>
        Public Property CompressCubeFile As Boolean
            Get
                Return m_CompressCubeFile
            End Get
            Set(value As Boolean)
                m_CompressCubeFile = value
            End Set

        End Property

#End Region

    End Class


End Namespace
