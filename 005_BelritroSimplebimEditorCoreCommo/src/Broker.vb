Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader

''' <summary>
''' Class for providing common data and functionality.
''' </summary>
Partial Public Class Broker

    ''' <summary>
    ''' Private so Broker is never instantiated; all its members are Shared and are used through
    ''' the class name.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Application Settings"

    Private Shared _applicationSettingsDeveloper As String
    Private Shared _applicationSettingsName As String
    Private Shared _applicationSettingsVersion As String
    Private Shared _applicationSettingsFile As String
    Private Shared _applicationSettingsFileExtension As String

    ''' <summary>
    ''' Created on first read, so callers never get Nothing, and every later read returns that
    ''' same instance.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationRuntimeConfigurations As ModuleConfiguration
        Get
            If _applicationRuntimeConfigurations Is Nothing Then
                _applicationRuntimeConfigurations = New ModuleConfiguration()
            End If
            Return _applicationRuntimeConfigurations
        End Get
    End Property
    Private Shared _applicationRuntimeConfigurations As ModuleConfiguration


    Public Shared Property ApplicationSettingsDeveloper As String
        Get
            Return _applicationSettingsDeveloper
        End Get
        Set(value As String)
            _applicationSettingsDeveloper = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the product name of the application.
    ''' The ProductName should be set via the assembly constants (recommemded), via the config-files,
    ''' or via the initialed settings manager. If set via the config-file, the name should be set to "SimpleBIM.NET"
    ''' </summary>
    ''' <value>The name.</value>
    Public Shared Property ApplicationSettingsProductName As String
        Get
            Return _applicationSettingsName
        End Get
        Set(value As String)
            _applicationSettingsName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the assembly version of the current application product.
    ''' The ProductVersion should be set via the assembly constants (recommemded), via the config-files,
    ''' or via the initialed settings manager. If set via the config-file, the version should be set to "8"
    ''' or to targeted version as string.
    ''' </summary>
    Public Shared Property ApplicationSettingsProductVersion As String
        Get
            Return _applicationSettingsVersion
        End Get
        Set(value As String)
            _applicationSettingsVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the filename of the application's product settings.
    ''' The filename should be set via the initialed settings manager. Default file configurations is set to
    ''' Settings.xml
    ''' </summary>
    Public Shared Property ApplicationSettingsFileName As String
        Get
            Return _applicationSettingsFile
        End Get
        Set(value As String)
            _applicationSettingsFile = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the filename extension of the application's product settings.
    ''' The filename extension should be set via the initialed settings manager. Default file configurations is set to
    ''' .Settings
    ''' </summary>
    Public Shared Property ApplicationSettingsFileExtension As String
        Get
            Return _applicationSettingsFileExtension
        End Get
        Set(value As String)
            _applicationSettingsFileExtension = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path of the current application's settings folder.
    ''' Notice: In Windows environments, Simplebim settings are stored in the LocalApplicationData
    ''' If missing and set to true, this operation creates the folder.
    ''' </summary>
    ''' <param name="createIfMissing">If set to true and the application settings folder is missing, creates the settings folder.</param>
    ''' <returns>The path to the application's settings folder.</returns>
    Public Shared ReadOnly Property ApplicationSettingsPath(Optional ByVal createIfMissing As Boolean = True, Optional ByVal versionOverride As String = Nothing) As String
        Get
            Dim p As String

            ' Builds LocalApplicationData\developer\product\version one segment at a time.
            ' When createIfMissing is true, each level is created before the next is appended.
            ' For example, developer "Dev", product "App" and version "8" give
            ' "<LocalApplicationData>\Dev\App\8".
            p = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            ' The developer, product and version properties should be set before this runs,
            ' because String.Format writes a Nothing value as an empty segment.
            p = String.Format("{0}\{1}", p, ApplicationSettingsDeveloper)
            If createIfMissing Then CreateFolderIfMissing(p)
            p = String.Format("{0}\{1}", p, ApplicationSettingsProductName)
            If createIfMissing Then CreateFolderIfMissing(p)
            ' Both Nothing and an empty override fall back to
            ' ApplicationSettingsProductVersion.
            If String.IsNullOrEmpty(versionOverride) Then
                p = String.Format("{0}\{1}", p, ApplicationSettingsProductVersion)
            Else
                p = String.Format("{0}\{1}", p, versionOverride)
            End If
            If createIfMissing Then CreateFolderIfMissing(p)
            Return p
        End Get
    End Property

    Public Shared ReadOnly Property ApplicationSettingsSubPath(ByVal subPath As String, Optional ByVal createIfMissing As Boolean = True) As String
        Get
            Dim p As String

            ' Always resolves against ApplicationSettingsProductVersion, because this property
            ' takes no version override.
            p = ApplicationSettingsPath(createIfMissing)
            ' Adds a leading separator only when subPath lacks one, so base and sub path are
            ' joined by a single separator. A Nothing subPath throws here.
            If Not subPath.StartsWith(SubPathSeparator()) Then subPath = SubPathSeparator() & subPath
            p &= subPath

            If createIfMissing Then CreateFolderIfMissing(p)
            Return p
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the folder exists after the attempt. Directory.CreateDirectory also
    ''' creates any missing parent folders and does nothing when the folder is already there.
    ''' </summary>
    Private Shared Function CreateFolderIfMissing(path As String) As Boolean
        If Not New System.IO.DirectoryInfo(path).Exists Then
            System.IO.Directory.CreateDirectory(path)
        End If
        Return New System.IO.DirectoryInfo(path).Exists
    End Function
#End Region


    Public Shared Property ModuleLoader As ModuleLoader

End Class
