Option Strict Off

#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Exceptions
Imports Belritro.Simplebim.Developer.Core.Settings
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports System.Xml

#End Region

Partial Public Class TemplateEngine
#Region "Properties"
    ''' <summary>
    ''' contains static compiled templates (will be compiled as embedded resources)
    ''' </summary>
    ''' <remarks></remarks>
    Private m_templateItems As List(Of TemplateItemBase)

    ''' <summary>
    ''' contains the template sections
    ''' </summary>
    ''' <remarks></remarks>
    Private m_templateSections As List(Of TemplateSection.TemplateSectionBase)

    ''' <summary>
    ''' contains metadata for a template
    ''' </summary>
    ''' <remarks></remarks>
    Private m_templateMetadata As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' stores groups as they are defined in the template
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly m_groups As Dictionary(Of String, DefineGroupBasedOnPropertyValues)

    ''' <summary>
    ''' stores pseudogroups (groups defined inside other groups) as parsed from template
    ''' </summary>
    ''' <remarks></remarks>
    Private m_structureGroups As List(Of DefineGroup)

    ''' <summary>
    ''' collects group in template for each element
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly m_groupsByElement As List(Of DefineGroupBasedOnPropertyValues)

    ''' <summary>
    ''' collects group in template separately for each merge rule
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly m_mappedGroupsByMerge As List(Of DefineGroupBasedOnPropertyValues)

    ''' <summary>
    ''' collects rowGroups for each DataCube document, it is necessary for elements and groups which are not recognized by any template
    ''' </summary>
    ''' <remarks></remarks>
    Private m_unmappedRowGroups As Dictionary(Of String, RowGroupBase)

    ''' <summary>
    ''' templateconfiguration for merging
    ''' </summary>
    Private ReadOnly m_configTemplate As ConfigTemplate

    ''' <summary>
    ''' true if merging isWokring
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly m_isMergeMode As Boolean


    ''' <summary>
    ''' UserAddonName with time
    ''' </summary>
    ''' <remarks></remarks>
    Private m_userAddonPath As String

    ''' <summary>
    ''' copyrights information
    ''' </summary>
    ''' <remarks></remarks>
    Private m_copyrightInfo As Editor.Core.Common.CopyrightInfo

    ''' <summary>
    ''' collecting datacube report
    ''' </summary>
    ''' <remarks></remarks>
    Private m_eventLog As List(Of EventLogItemEventArgs)

    ''' <summary>
    ''' total count of reported errors and warnings
    ''' </summary>
    ''' <remarks></remarks>
    Private m_countOfErrors, m_countOfWarnings As Integer


    ''' <summary>
    ''' matching keyword -> replacement
    ''' </summary>
    Private ReadOnly m_replacementTable As Dictionary(Of String, String)


    Private WithEvents _userTemplateMonitor As FileSystemWatcher


#Region "Settings"

#Region "private,static"

    Private Shared m_templates As Dictionary(Of String, TemplateInfo)
    Private Shared m_defaultTemplateKey As String
    Private Shared m_importTemplateKey As String
    Private Shared m_importTemplateSilent As Boolean
    Private Shared m_userTemplateFolder As String
    Private Shared m_builtInTemplateFolder As String
    Private Shared m_addonTemplateFolder As String
    Private Shared m_TemplateTemplateFile As String
    'determines if correct values assigned to all settings
    Private Shared m_settingsValid As Boolean
    'synchronizes access to the template cache
    Private Shared ReadOnly synRootObject As New Object
    Private Shared m_templatesInitialized As Boolean?


#End Region

    ''' <summary>
    ''' Loads the templates from a folder
    ''' and adds them to the user template cache.
    ''' Only templates with a higher version label are loaded.
    ''' </summary>
    ''' <param name="folder"></param>
    ''' <returns>The number of newly added templates</returns>
    Public Shared Function AddTemplateFilesFromFolder(folder As String) As Integer
        ' Counts only keys newly added to the dictionary, whether from the cache or from a
        ' file.
        Dim nLoadedTemplates = 0
        Dim template As TemplateInfo = Nothing
        If m_templates Is Nothing Then
            ' Keys are compared case-insensitively, so keys that differ only in case count as
            ' duplicates and go through the version check.
            m_templates = New Dictionary(Of String, TemplateInfo)(StringComparer.OrdinalIgnoreCase)
        End If
        Dim templateCache As SettingsNode = Nothing
        ' The dictionary is created before this check, so even a missing folder leaves
        ' Templates non-null. A null path also returns 0, since Directory.Exists gives False
        ' for it.
        If Not Directory.Exists(folder) Then Return 0
        'parse node for required folder
        Dim templateCacheIndex = Application.Settings.GetOrAddNode("TemplateCache")

        templateCacheIndex.Location = "User.TemplateCache.Index" 'relative node location
        ' The cache node is named after the last path segment only. For example,
        ' "C:\Data\Templates" gives "Templates", so folders with the same final name share one
        ' node. A path ending in a backslash yields an empty name.
        Dim folderName = folder.Substring(folder.LastIndexOf("\") + 1)
        templateCache = templateCacheIndex.GetOrAddNode(folderName)
        templateCache.Location = $"User.TemplateCache.{folderName}" 'relative node location
        Dim templatesFromCache = New TemplateInfoCollection
        ' This runs outside the Try block, so a failure rebuilding a cached node propagates to
        ' the caller instead of being reported.
        For Each cacheNode In templateCache.Nodes
            template = New TemplateInfo(cacheNode)
            templatesFromCache.Templates.Add(template)
        Next

        Try
            ' This group is always closed in the Finally block, so every exit path keeps
            ' report groups balanced.
            Application.StartReportGroup($"Loading templates from folder {folder}")
            Dim di As New DirectoryInfo(folder)
            Dim fi As FileInfo
            'enumerate all file ant add new templates to cache
            For Each fi In di.GetFiles()
                If Not IsTemplateFile(fi.FullName) Then Continue For
                Dim loadedTemplate As TemplateInfo = Nothing
                Dim wasLoadedFromCache As Boolean = False
                Dim isReplacedByNewer As Boolean
                If templatesFromCache.TryGetInfo(fi.FullName, loadedTemplate) Then
                    ' A cached entry is reused only while the file's MD5 still matches the
                    ' stored hash. Any change to the content forces a full re-parse.
                    If Common.Tools.GetMD5(fi.FullName, False) <> loadedTemplate.Md5Hash Then
                        loadedTemplate = GetTemplateInfo(fi.FullName)
                    Else
                        wasLoadedFromCache = True
                    End If
                Else
                    loadedTemplate = GetTemplateInfo(fi.FullName)
                End If
                If loadedTemplate IsNot Nothing Then
                    Dim existingTemplate As TemplateInfo = Nothing
                    If Not m_templates.TryGetValue(loadedTemplate.Key, existingTemplate) Then
                        isReplacedByNewer = False
                        If wasLoadedFromCache Then
                            ' only when we hadn't to search for finding the file
                            ' we count it if it was loaded from cache
                            m_templates.Add(loadedTemplate.Key, loadedTemplate)
                            nLoadedTemplates += 1
                            Application.ReportInformation($"Template loaded from cache ""{loadedTemplate.Name}""")
                        End If
                    Else
                        isReplacedByNewer = True
                        If loadedTemplate.Version = existingTemplate.Version Then
                            Application.ReportError($"Duplicate key: {loadedTemplate.Key}. Failed to load template ""{loadedTemplate.Name}"" from ""{loadedTemplate.FileNameWithoutPath}"" because template ""{existingTemplate.Name}"" from ""{existingTemplate.FileName}"" has the same key and version.")
                        ElseIf loadedTemplate.Version > existingTemplate.Version Then
                            Application.ReportWarning($"Duplicate key: {loadedTemplate.Key}. Template ""{loadedTemplate.Name}"" from ""{loadedTemplate.FileNameWithoutPath}"" has same key but is newer than ""{existingTemplate.Name}"" from ""{existingTemplate.FileName}"". Using newer version.")
                            ' The newer template replaces the old one, but this replacement
                            ' does not add to the returned count.
                            m_templates(existingTemplate.Key) = loadedTemplate
                        Else
                            Application.ReportError($"Duplicate key: {loadedTemplate.Key}. Failed to load template ""{loadedTemplate.Name}"" from ""{loadedTemplate.FileNameWithoutPath}"" because template ""{existingTemplate.Name}"" from ""{existingTemplate.FileName}"" has the same key and is newer.")
                        End If
                    End If
                End If
                ' Files parsed fresh are added to the dictionary only here; cache hits were
                ' already added above. isReplacedByNewer is True for every duplicate-key
                ' outcome, so a duplicate key is never passed on, even when the version check
                ' rejected it.
                If Not wasLoadedFromCache AndAlso Not isReplacedByNewer AndAlso AddingTemplateToCache(fi.FullName, loadedTemplate) Then
                    nLoadedTemplates += 1
                End If
            Next
            ' The node is rebuilt from the whole shared dictionary, which also holds templates
            ' from other folders. Entries for files no longer present are dropped unless their
            ' key is still loaded.
            templateCache.Nodes.Clear()
            For Each template In m_templates.Values
                template.AddorReplaceSettingsNode(templateCache)
            Next
        Catch ex As Exception
            ' Files already processed stay in the dictionary and the partial count is
            ' returned, but the cache node is not rewritten.
            Application.ReportError($"Loading templates from folder failed with the following message: {ex.Message}")
        Finally
            Application.EndReportGroup()
        End Try
        Return nLoadedTemplates
    End Function


    ''' <summary>
    ''' Returns True only when a new key was stored. When the key already exists, the first
    ''' entry is kept regardless of version, unlike the version rule in
    ''' AddTemplateFilesFromFolder. Errors are reported and give False.
    ''' </summary>
    Private Shared Function AddingTemplateToCache(path As String, template As TemplateInfo) As Boolean
        Dim wasAdded As Boolean = False
        SyncLock synRootObject
            Try
                If m_templates Is Nothing Then
                    m_templates = New Dictionary(Of String, TemplateInfo)(StringComparer.OrdinalIgnoreCase)
                End If
                ' A template of Nothing means it has not been parsed yet, so it is read from
                ' the path here.
                If template Is Nothing Then
                    template = GetTemplateInfo(path)
                End If
                If template Is Nothing Then
                    Application.ReportWarning($"Failed to load template: {path}")
                ElseIf String.IsNullOrWhiteSpace(template.Key) Then
                    Application.ReportWarning($"Failed to read template key for: {path}")
                Else
                    If Not m_templates.ContainsKey(template.Key) Then
                        'store the template and report that
                        wasAdded = True
                        m_templates.Add(template.Key, template)
                        Application.ReportInformation($"Template loaded from file ""{template.Name}""")
                    Else
                        Application.ReportWarning($"The templates ""{template.FileNameWithoutPath}"" and ""{m_templates(template.Key).FileNameWithoutPath}"" have the same key {template.Key}")
                    End If
                End If
            Catch ex As Exception
                Application.ReportError($"Error loading template: {path}", ex)
            End Try
        End SyncLock
        Return wasAdded
    End Function

    ''' <summary>
    ''' After this, Templates returns empty and DefaultTemplate and ImportTemplate return
    ''' Nothing until a folder is loaded again.
    ''' </summary>
    Public Shared Sub ClearTemplates()
        m_templates = Nothing
    End Sub

    ''' <summary>
    ''' template informations defined in templates or settings.xml
    ''' </summary>
    Public Shared ReadOnly Property Templates As Dictionary(Of String, TemplateInfo)
        Get
            ' A new empty dictionary is returned on every call while nothing is loaded, so
            ' anything added to it is lost.
            If m_templates Is Nothing Then
                Return New Dictionary(Of String, TemplateInfo)(StringComparer.OrdinalIgnoreCase)
            End If
            Return m_templates
        End Get
    End Property


    ''' <summary>
    ''' template info for default template
    ''' </summary>
    Public Shared ReadOnly Property DefaultTemplate As TemplateInfo
        Get
            ' Returns Nothing when no default key is set or the key is not loaded.
            If m_templates Is Nothing OrElse String.IsNullOrEmpty(m_defaultTemplateKey) OrElse Not m_templates.ContainsKey(m_defaultTemplateKey) Then
                Return Nothing
            End If
            Return m_templates(m_defaultTemplateKey)
        End Get
    End Property

    ''' <summary>
    ''' When stored as ImportTemplateKey, this value makes ImportTemplate return Nothing.
    ''' </summary>
    Public Const NO_IMPORT_TEMPLATE As String = "<-no template->"

    ''' <summary>
    ''' key for default template
    ''' </summary>
    Public Shared Property DefaultTemplateKey As String
        Get
            Return m_defaultTemplateKey
        End Get
        Set(value As String)
            m_defaultTemplateKey = value
        End Set
    End Property

    ''' <summary>
    ''' template info for importing
    ''' </summary>
    ''' 
    Public Shared ReadOnly Property ImportTemplate As TemplateInfo
        Get
            If String.IsNullOrEmpty(m_importTemplateKey) Then
                Return DefaultTemplate
            End If

            ' The sentinel explicitly disables the import template. This differs from an empty
            ' key, which falls back to the default template.
            If m_importTemplateKey = NO_IMPORT_TEMPLATE Then
                Return Nothing
            End If

            ' An unknown key gives Nothing rather than falling back to the default template.
            If m_templates Is Nothing OrElse Not m_templates.ContainsKey(m_importTemplateKey) Then
                Return Nothing
            End If

            Return m_templates(m_importTemplateKey)
        End Get
    End Property

    ''' <summary>
    ''' key for template used for importing
    ''' </summary>
    Public Shared Property ImportTemplateKey As String
        Get
            Return m_importTemplateKey
        End Get
        Set(value As String)
            m_importTemplateKey = value
        End Set
    End Property

    ''' <summary>
    ''' if it is true the mapping to the ALTER_IMPORT_TEMPLATE will not be shown, but it will be working
    ''' </summary>
    Public Shared Property ImportTemplateSilent As Boolean
        Get
            Return m_importTemplateSilent
        End Get
        Set(value As Boolean)
            m_importTemplateSilent = value
        End Set
    End Property


    ''' <summary>
    '''  relative path for user's templates
    ''' </summary>
    Public Shared Property UserTemplateFolder As String
        Get
            Return m_userTemplateFolder
        End Get
        Set(value As String)
            m_userTemplateFolder = value
        End Set
    End Property

    ''' <summary>
    ''' relative path for built-in templates
    ''' </summary>
    Public Shared Property BuiltInTemplateFolder As String
        Get
            Return m_builtInTemplateFolder
        End Get
        Set(value As String)
            m_builtInTemplateFolder = value
        End Set
    End Property

    ''' <summary>
    ''' root folder for add-on templates
    ''' </summary>
    Public Shared Property AddonTemplateRootFolder As String
        Get
            Return m_addonTemplateFolder
        End Get
        Set(value As String)
            m_addonTemplateFolder = value
        End Set
    End Property

    ''' <summary>
    ''' relative path for template in order to create new templates
    ''' </summary>
    Public Shared Property TemplateTemplateFile As String
        Get
            Return m_TemplateTemplateFile
        End Get
        Set(value As String)
            m_TemplateTemplateFile = value
        End Set
    End Property


#End Region

    ''' <summary>
    '''  unimports template
    ''' </summary>
    Public Sub Unload()
        ' Assigning Nothing to a WithEvents field unhooks the handlers attached by Handles
        ' clauses.
        If _userTemplateMonitor IsNot Nothing Then
            _userTemplateMonitor.EnableRaisingEvents = False
            _userTemplateMonitor.Dispose()
        End If
        _userTemplateMonitor = Nothing
        If fw IsNot Nothing Then
            fw.EnableRaisingEvents = False
            fw.Dispose()
        End If
        fw = Nothing
        m_unmappedRowGroups = Nothing
    End Sub


#End Region

#Region "Events"

    Public Event TemplateAdded As TemplateAddedEventHandler

#End Region

End Class
