' Holds process-wide static state for the editor: the application title with version and license
' suffix, add-on settings nodes, IFC export and merge option lists, and a startup script read from
' a text file. The export option list and the file mark feed ConfigureDedravaRexequence, which
' rebuilds an exchange configuration from them on each call. The startup script is a list of
' key/value items. ParseStartupScriptFile fills it. Callers then fetch the next pending item and
' report completion through the matching *Done method, which overwrites that item with a "done"
' marker so the next pending item comes up.
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports DeveloperCore = Belritro.Simplebim.Developer.Core

''' <summary>
''' A private constructor prevents instances, so every member is shared and the values persist for
''' the whole process.
''' </summary>
Public Class Settings

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property ApplicationName As String
        Get
            Return DeveloperCore.Application.Name
        End Get
    End Property

    ''' <summary>
    ''' Kept as given by SetApplicationVersion; ApplicationNameWithVersion trims any overlap with
    ''' the application name from it on each read.
    ''' </summary>
    Private Shared _applicationVersion As String
    Public Shared Sub SetApplicationVersion(value As String)
        _applicationVersion = value
    End Sub

    ''' <summary>
    ''' Drops the longest leading part of the version that the name already ends with, so the
    ''' version text is not shown twice. For example, name "App 4.2" and version "4.2.7" give an
    ''' overlap of 3, and the result is "App 4.2 (.7)". Any exception falls back to the untrimmed
    ''' form.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationNameWithVersion As String
        Get
            Try
                ' A null or blank version skips trimming and yields the name followed by empty or
                ' blank parentheses.
                If String.IsNullOrWhiteSpace(_applicationVersion) Then Return String.Format("{0} ({1})", ApplicationName, _applicationVersion)

                ' Despite its name, this holds the upper bound for the overlap length: the shorter
                ' of the two string lengths, or 0 when the name is blank.
                Dim name = _applicationVersion.Length
                If String.IsNullOrWhiteSpace(ApplicationName) Then
                    name = 0
                ElseIf ApplicationName.Length < name Then
                    name = ApplicationName.Length
                End If

                Dim version = 0
                ' Every prefix length is tested and no loop exits early, so the last match, which
                ' is the longest overlap, wins. The comparison ignores case.
                For i As Integer = 1 To name
                    If ApplicationName.EndsWith(_applicationVersion.Substring(0, i), StringComparison.OrdinalIgnoreCase) Then
                        version = i
                    End If
                Next

                If version > 0 Then
                    Return String.Format("{0} ({1})", ApplicationName, _applicationVersion.Substring(version))
                Else
                    Return String.Format("{0} ({1})", ApplicationName, _applicationVersion)
                End If
            Catch ex As Exception
                Return String.Format("{0} ({1})", ApplicationName, _applicationVersion)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Appends a suffix chosen by license type. Academic gets " NFR" only when IsAcademic is True,
    ''' and nothing otherwise. License types without a case fall through to the plain versioned
    ''' name.
    ''' </summary>
    Public Shared ReadOnly Property ApplicatioNameWithVersionAndLicense As String
        Get
            Dim licType = DeveloperCore.Application.ApplicationLicense.LicenseType
            Select Case licType
                Case Licensing.LicenseType.Evaluation
                    Return ApplicationNameWithVersion + " EVAL"
                Case Licensing.LicenseType.Academic
                    If (DeveloperCore.Application.ApplicationLicense.IsAcademic = True) Then
                        Return ApplicationNameWithVersion + " NFR"
                    Else
                        Return ApplicationNameWithVersion + ""
                    End If
                Case Licensing.LicenseType.GPL
                    Return ApplicationNameWithVersion + " GPL-SOLVER"
                Case Licensing.LicenseType.Unknown
                    Return ApplicationNameWithVersion + " NL"
            End Select

            Return ApplicationNameWithVersion
        End Get
    End Property

    ''' <summary>
    ''' Creates or reuses the "Addons" root and a child keyed by the GUID string. Location labels
    ''' are reassigned on every call, so the latest addonName replaces any earlier one.
    ''' </summary>
    Public Shared Function GetOrAddAddonSettingsNode(addonName As String, addonGuid As Guid) As DeveloperCore.Settings.SettingsNode
        Dim rootNode = DeveloperCore.Application.Settings.Nodes.GetOrAdd("Addons")
        rootNode.Location = "Addons"
        Dim addonSettNode = rootNode.Nodes.GetOrAdd(addonGuid.ToString())
        addonSettNode.Location = String.Format("Settings for {0}", addonName)
        Return addonSettNode
    End Function

    ''' <summary>
    ''' Looks up the same root name and GUID string that GetOrAddAddonSettingsNode uses. On a miss
    ''' it returns False and leaves node untouched.
    ''' </summary>
    Public Shared Function TryGetAddonSettingsNode(addonGuid As Guid, ByRef node As DeveloperCore.Settings.SettingsNode) As Boolean
        Dim foundNode As DeveloperCore.Settings.SettingsNode = Nothing

        If DeveloperCore.Application.Settings.TryGetNode("Addons/" & addonGuid.ToString(), foundNode) Then
            node = foundNode
            Return True
        End If

        Return False
    End Function

    Public Shared Property PersistIfcExportOptions As Boolean

    Private Shared _includedIfcExportOptions As List(Of String)
    ''' <summary>
    ''' Created lazily, so the getter never returns Nothing, even after Nothing has been assigned
    ''' through the setter.
    ''' </summary>
    Public Shared Property IncludedIfcExportOptions As List(Of String)
        Get
            If _includedIfcExportOptions Is Nothing Then _includedIfcExportOptions = New List(Of String)

            Return _includedIfcExportOptions
        End Get
        Set(value As List(Of String))
            _includedIfcExportOptions = value
        End Set
    End Property
    ''' <summary>
    ''' Adding keeps each key at most once. Remove takes out one occurrence and does nothing when
    ''' the key is absent.
    ''' </summary>
    Public Shared Sub SetIfcExportOption(key As String, setOption As Boolean)
        If setOption Then
            If IncludedIfcExportOptions.Contains(key) = False Then
                IncludedIfcExportOptions.Add(key)
            End If
        Else
            IncludedIfcExportOptions.Remove(key)
        End If
    End Sub

    Public Shared Property ShowSettingsAtIfcExport As Boolean

    ' The option keys that the template engine (part 006) sets for grids and objects without geometry.
    Public Const ExportIfcBuildingGrids As String = Constants.SETTING_WRITE_GRIDS
    Public Const ExportIfcAllObjectsIncludingObjectsWithoutGeometry As String = Constants.SETTING_KEEP_NOGEOMETRY

    ''' <summary>
    ''' Used as the stem of the exported file name, with the caller's postfix appended.
    ''' String.Concat treats Nothing as empty.
    ''' </summary>
    Private Shared _ifcFileMark As String
    Public Shared Property IfcFileMark As String
        Get
            Return _ifcFileMark
        End Get
        Set(value As String)
            _ifcFileMark = value
        End Set
    End Property

    Public Shared Property PersistIfcMergeOptions As Boolean

    Private Shared _includedIfcMergeOptions As List(Of String)
    ''' <summary>
    ''' Uses the same lazy-creation rule as IncludedIfcExportOptions.
    ''' </summary>
    Public Shared Property IncludedIfcMergeOptions As List(Of String)
        Get
            If _includedIfcMergeOptions Is Nothing Then _includedIfcMergeOptions = New List(Of String)

            Return _includedIfcMergeOptions
        End Get
        Set(value As List(Of String))
            _includedIfcMergeOptions = value
        End Set
    End Property
    ''' <summary>
    ''' Adds merge option keys at most once and removes them without error when absent, as
    ''' SetIfcExportOption does.
    ''' </summary>
    Public Shared Sub SetIfcMergeOption(key As String, setOption As Boolean)
        If setOption Then
            If IncludedIfcMergeOptions.Contains(key) = False Then
                IncludedIfcMergeOptions.Add(key)
            End If
        Else
            IncludedIfcMergeOptions.Remove(key)
        End If
    End Sub

    Public Shared Property ShowSettingsAtIfcMerge As Boolean

    ''' <summary>
    ''' Convenience overload that passes an empty file-name postfix.
    ''' </summary>
    Public Shared Sub ConfigureDedravaRexequence(ds As DeveloperCore.Runtime.Exchange.DedravaRexequence, ifcVersion As IfcVersion)
        ConfigureDedravaRexequence(ds, ifcVersion, String.Empty)
    End Sub

    ''' <summary>
    ''' Rebuilds the decubifier configuration from scratch from the current shared settings. The
    ''' caller must set IfcFileMark and the export options before calling.
    ''' </summary>
    Public Shared Sub ConfigureDedravaRexequence(ds As DeveloperCore.Runtime.Exchange.DedravaRexequence, ifcVersion As IfcVersion, fileNamePostfix As String)
        Dim conf = ds.DecubifierConfiguration

        ' Clearing first means repeated exports start from the same base and do not accumulate
        ' entries from earlier calls.
        conf.Clear()
        ' The schema entry is added first. Only the two handled IFC versions add one.
        AddIfcVersionToConfiguration(ifcVersion, conf)
        conf.Add(Keys.ModuleConfigurationNameFileInstruction, Keys.ModuleConfigurationNameFileInstructionValueExportIfc2x3)
        conf.Add(Keys.ModuleConfigurationNameObjFullGeometry)
        ' The license suffix is included, so the exported file records the same title the
        ' application shows.
        conf.Add(Keys.ModuleConfigurationNameFileApplicationName, String.Format("{0}", ApplicatioNameWithVersionAndLicense))
        conf.Add(Keys.ModuleConfigurationNameFileName, String.Concat(IfcFileMark, fileNamePostfix))

        ' From here on, each export option key present in the list adds its matching configuration
        ' entry. Absent keys add nothing, so an empty option list leaves only the base entries
        ' above.
        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotQuantify) Then
            conf.Add(Keys.ModuleConfigurationNameQuantifyReplicates)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotMergeReplicates) Then
            conf.Add(Keys.ModuleConfigurationNameMergeReplicates)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotAssignBuildings) Then
            conf.Add(Keys.ModuleConfigurationNameCleanMetaFile)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotIncludeAttributes) Then
            conf.Add(Keys.ModuleConfigurationNameObjScanAttributes)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotAddAssociates) Then
            conf.Add(Keys.ModuleConfigurationNameObjAddAssociates)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotIncludeReferences) Then
            conf.Add(Keys.ModuleConfigurationNameObjIncludeReferences)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotIncludeSurfaceData) Then
            conf.Add(Keys.ModuleConfigurationNameObjScanSurface)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotIncludeRepresentations) Then
            conf.Add(Keys.ModuleConfigurationNameObjScanRepresentation)
        End If

        'do not group poins and colors
        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotGroupPointsAndColors) Then
            conf.Add(Keys.ModuleConfigurationNameObjGroupPointsAndColor)
        End If

        'do not include styles
        If IncludedIfcExportOptions.Contains(Keys.ExportIfcDoNotIncludeStyles) Then
            conf.Add(Keys.ModuleConfigurationNameObjIncludeStyle)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcExcludeLayerAssignments) Then
            conf.Add(Keys.ModuleConfigurationNameExportResourceLayerName)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcExcludeStyledItemProperties) Then
            conf.Add(Keys.ModuleConfigurationNameExportResourceStyledItem)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcExcludeAggregations) Then
            conf.Add(Keys.ModuleConfigurationNameExportExcludeAggregation)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcExcludeRepresentations) Then
            conf.Add(Keys.ModuleConfigurationNameExportExcludeShapeRepresentation)
        End If

        If IncludedIfcExportOptions.Contains(Keys.ExportIfcExcludeSurfaces) Then
            conf.Add(Keys.ModuleConfigurationNameExcludeSurface)
        End If

    End Sub

    ''' <summary>
    ''' Modules that do not expose a configuration through IWithModuleConfiguration are ignored
    ''' without error.
    ''' </summary>
    Public Shared Sub AddIfcVersionToModuleConfiguration(ifcVersion As IfcVersion, [module] As IModule)
        If TypeOf [module] Is IWithModuleConfiguration Then
            Dim conf = CType([module], IWithModuleConfiguration).Configuration
            AddIfcVersionToConfiguration(ifcVersion, conf)
        End If
    End Sub

    ''' <summary>
    ''' Versions other than the two listed add no schema entry, so the receiving module falls back
    ''' to whatever it does without one.
    ''' </summary>
    Public Shared Sub AddIfcVersionToConfiguration(ifcVersion As IfcVersion, conf As ModuleConfiguration)
        Select Case ifcVersion
            Case IfcVersion.IfcVersion4Add2
                conf.Add(Keys.ModuleConfigurationNameFileSchema, "IFC4Add2")
            Case IfcVersion.IfcVersion4Alpha
                conf.Add(Keys.ModuleConfigurationNameFileSchema, "IFC4")
        End Select
    End Sub

#Region "Runtime settings"

    Public Shared Property HasStartupParameters As Boolean
    Public Shared Property HasStartupScript As Boolean
    ''' <summary>
    ''' Gates the TryGetFirst* lookups and, by default, TryGetNextStartupScriptItem. FileImportDone
    ''' and FileOpenDone set it.
    ''' </summary>
    Public Shared Property ApplicationStartupCompleted As Boolean

    Public Const SCRIPT_KEY_IMPORT As String = "import"
    Public Const SCRIPT_KEY_EXPORT As String = "export"
    Public Const SCRIPT_KEY_OPEN = "open"
    Public Const SCRIPT_KEY_SAVE As String = "save"
    Public Const SCRIPT_KEY_APPLY As String = "apply"
    Public Const SCRIPT_KEY_DELETE As String = "delete"
    Public Const SCRIPT_KEY_CLOSE As String = "close"
    ''' <summary>
    ''' Replaces an item's key once its operation has finished. Items are overwritten rather than
    ''' removed, so the list's length and order stay stable.
    ''' </summary>
    Public Const SCRIPT_KEY_DONE As String = "done"
    Public Const SCRIPT_KEY_LOG_START As String = "startlog"
    Public Const SCRIPT_KEY_LOG_SAVE As String = "savelog"
    Public Const SCRIPT_KEY_RUN As String = "run"
    Public Const SCRIPT_KEY_MERGE As String = "merge"
    Public Const SCRIPT_KEY_VARIABLE As String = "variable"
    Public Const SCRIPT_KEY_SETTING As String = "setting"

    Private Shared _startupScript As List(Of ModuleConfigurationItem)
    Public Shared ReadOnly Property StartupScript As List(Of ModuleConfigurationItem)
        Get
            If _startupScript Is Nothing Then _startupScript = New List(Of ModuleConfigurationItem)
            Return _startupScript
        End Get
    End Property

    Public Shared Function TryGetNextStartupScriptItem(ByRef item As ModuleConfigurationItem) As Boolean
        Return TryGetNextStartupScriptItem(True, item)
    End Function

    ''' <summary>
    ''' Returns the first item not yet marked done. The item stays in the list, so the same one is
    ''' returned again until its *Done method marks it.
    ''' </summary>
    Public Shared Function TryGetNextStartupScriptItem(requireStartupCompleted As Boolean, ByRef item As ModuleConfigurationItem) As Boolean
        If (requireStartupCompleted = True) AndAlso (ApplicationStartupCompleted = False) Then Return False

        For Each startupItem In StartupScript
            If startupItem.Key <> SCRIPT_KEY_DONE Then
                item = startupItem
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Comparison is exact and case-sensitive, unlike TryGetFirstItem and OperationDone.
    ''' </summary>
    Public Shared Function HasStartupScriptItem(key As String) As Boolean
        For Each scriptItem In StartupScript
            If scriptItem.Key = key Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A blank value falls back to a key-only item. A blank key adds nothing. Key and value are
    ''' trimmed before storing.
    ''' </summary>
    Public Shared Sub AddToStartupScript(key As String, value As String)
        If String.IsNullOrWhiteSpace(value) Then
            Call AddToStartupScript(key)
        Else
            If String.IsNullOrWhiteSpace(key) = False Then
                StartupScript.Add(New ModuleConfigurationItem(key.Trim(), value.Trim()))
            End If
        End If
    End Sub

    Public Shared Sub AddToStartupScript(key As String)
        If String.IsNullOrWhiteSpace(key) = False Then StartupScript.Add(New ModuleConfigurationItem(key.Trim()))

    End Sub

    Public Shared Function TryGetFirstStartupImportFile(ByRef [file] As String) As Boolean

        Dim item As ModuleConfigurationItem = Nothing
        If TryGetFirstItem(SCRIPT_KEY_IMPORT, item) Then
            [file] = item.Value
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function TryGetFirstStartupImportFileItem(ByRef item As ModuleConfigurationItem) As Boolean
        Return TryGetFirstItem(SCRIPT_KEY_IMPORT, item)
    End Function

    Public Shared Function TryGetFirstStartupExportFile(ByRef [file] As String) As Boolean

        Dim item As ModuleConfigurationItem = Nothing
        If TryGetFirstItem(SCRIPT_KEY_EXPORT, item) Then
            [file] = item.Value
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function TryGetFirstStartupOpenFile(ByRef [file] As String) As Boolean

        Dim item As ModuleConfigurationItem = Nothing
        If TryGetFirstItem(SCRIPT_KEY_OPEN, item) Then
            [file] = item.Value
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function TryGetFirstStartupOpenFileItem(ByRef item As ModuleConfigurationItem) As Boolean
        Return TryGetFirstItem(SCRIPT_KEY_OPEN, item)
    End Function

    Public Shared Function TryGetFirstStartupTemplateFile(ByRef [file] As String) As Boolean

        Dim item As ModuleConfigurationItem = Nothing
        If TryGetFirstItem(SCRIPT_KEY_APPLY, item) Then
            [file] = item.Value
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the first item whose key matches, ignoring case. Items already marked done no longer
    ''' carry their original key, so they are skipped. Nothing is returned before
    ''' ApplicationStartupCompleted is set.
    ''' </summary>
    Private Shared Function TryGetFirstItem(type As String, ByRef item As ModuleConfigurationItem) As Boolean

        If ApplicationStartupCompleted = False Then Return False

        For Each startupItem In StartupScript
            If startupItem.Key.Equals(type, StringComparison.OrdinalIgnoreCase) Then
                item = startupItem
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' True only when the final script item is "close", compared after lowercasing the key.
    ''' </summary>
    Public Shared ReadOnly Property HasStartupClose As Boolean
        Get
            Return (StartupScript.Count <> 0) AndAlso (StartupScript.Last().Key.ToLower() = SCRIPT_KEY_CLOSE)
        End Get
    End Property

    ''' <summary>
    ''' The fail-log path is the value of a trailing "close" item. A close without a value, or any
    ''' other last item, yields False.
    ''' </summary>
    Public Shared Function TryGetStartupFailLogFile(ByRef [file] As String) As Boolean
        If (StartupScript.Count = 0) OrElse (StartupScript(StartupScript.Count - 1).Key.ToLower() <> Settings.SCRIPT_KEY_CLOSE) OrElse (String.IsNullOrWhiteSpace(StartupScript.Last().Value) = True) Then
            Return False
        Else
            [file] = StartupScript.Last().Value
            Return True
        End If
    End Function

    ''' <summary>
    ''' A completed import also marks startup as complete, which unlocks the TryGetFirst* lookups.
    ''' </summary>
    Public Shared Sub FileImportDone()
        Call OperationDone(SCRIPT_KEY_IMPORT)

        ApplicationStartupCompleted = True
    End Sub

    Public Shared Sub FileMergeDone()
        Call OperationDone(SCRIPT_KEY_MERGE)

    End Sub

    Public Shared Sub FileOpenDone()
        Call OperationDone(SCRIPT_KEY_OPEN)

        ApplicationStartupCompleted = True
    End Sub

    Public Shared Sub TemplateApplyDone()
        Call OperationDone(SCRIPT_KEY_APPLY)
    End Sub

    Public Shared Sub RunToolDone()
        Call OperationDone(SCRIPT_KEY_RUN)
    End Sub

    Public Shared Sub FileExportDone()
        Call OperationDone(SCRIPT_KEY_EXPORT)
    End Sub

    Public Shared Sub FileSaveDone()
        Call OperationDone(SCRIPT_KEY_SAVE)
    End Sub

    Public Shared Sub FileDeleteDone()
        Call OperationDone(SCRIPT_KEY_DELETE)
    End Sub

    Public Shared Sub StartLogDone()
        Call OperationDone(SCRIPT_KEY_LOG_START)
    End Sub

    Public Shared Sub SaveLogDone()
        Call OperationDone(SCRIPT_KEY_LOG_SAVE)
    End Sub

    ''' <summary>
    ''' The key is lowercased to match OperationDone, which lowercases script keys before comparing.
    ''' </summary>
    Public Shared Sub UnknownDone(item As String)
        Call OperationDone(item.ToLower())
    End Sub

    ''' <summary>
    ''' Marks only the first item whose lowercased key equals type. A script with two imports needs
    ''' two FileImportDone calls. An unmatched type changes nothing.
    ''' </summary>
    Private Shared Sub OperationDone(type As String)
        For i As Integer = 0 To StartupScript.Count - 1
            If StartupScript.Item(i).Key.ToLower() = type Then
                StartupScript.Item(i) = New ModuleConfigurationItem(SCRIPT_KEY_DONE)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the script line by line, ignoring blank lines and lines beginning with "#". Known
    ''' variable tokens are substituted into each line before it is parsed into an item. The
    ''' "merge", "variable" and "setting" lines are handled here; every other item is appended to
    ''' StartupScript in file order.
    ''' </summary>
    Public Shared Sub ParseStartupScriptFile(scriptFile As String, modelFile As String)

        'read script file

        Dim line As String
        Dim item As ModuleConfigurationItem
        Dim key As String
        Dim value As String
        Dim path As String
        Dim pathMask As String
        Dim fileMask As String
        Dim fileName As String
        Dim itemFile As String = Nothing
        Dim itemConfig As ModuleConfiguration = Nothing

        Try
            ' Sets the backing field of the HasStartupScript auto-property. VB matches the name
            ' regardless of case.
            _hasStartupScript = True

            Dim variables As New Dictionary(Of String, String)

            Using sr As StreamReader = File.OpenText(scriptFile)
                Dim fi = New System.IO.FileInfo(scriptFile)
                path = fi.Directory.ToString()
                ' Built-in variables come from the script's folder and, when the model file
                ' exists, from the model path. For example, "model.ifc" gives the name "model" and
                ' the extension "ifc". A file without an extension gives an empty extension.
                variables.Add(Keys.Constants.PATH, path)

                If String.IsNullOrEmpty(modelFile) = False AndAlso File.Exists(modelFile) Then
                    Dim mfi As New System.IO.FileInfo(modelFile)
                    variables.Add(Keys.Constants.FILE, modelFile)
                    variables.Add(Keys.Constants.DIR, mfi.DirectoryName)
                    variables.Add(Keys.Constants.NAME, mfi.Name.Substring(0, mfi.Name.Length - mfi.Extension.Length))
                    variables.Add(Keys.Constants.EXT, If(mfi.Extension.Length > 0, mfi.Extension.Substring(1), String.Empty))
                End If

                ' Each pass reads one line before the Peek test. An empty file still makes one
                ' ReadLine call, which returns Nothing and is skipped.
                Do
                    line = sr.ReadLine()
                    If String.IsNullOrWhiteSpace(line) Then Continue Do

                    line = line.Trim()
                    If line.TrimStart().StartsWith("#") Then Continue Do

                    ' Substitution covers only variables defined so far, so a variable is
                    ' available from the line after its definition onward.
                    For Each aVariable In variables
                        line = line.Replace(aVariable.Key, aVariable.Value)
                    Next
                    item = ModuleConfiguration.ParseItemFromString(line)

                    If String.IsNullOrEmpty(item.Key) Then Continue Do

                    ' A merge whose file part ends in a wildcard mask expands to one merge item
                    ' per matching file. Each item's options are re-appended as "|key:value" so
                    ' GetStartupScriptItemValueAndConfiguration can split them back out. For
                    ' example, a match "x.ifc" with one option k/v becomes "...\x.ifc|k:v".
                    If item.Key.Equals(SCRIPT_KEY_MERGE, StringComparison.OrdinalIgnoreCase) Then
                        Call GetStartupScriptItemValueAndConfiguration(item, itemFile, itemConfig)
                        Try
                            ' The mask is whatever follows the last backslash. A masked path with
                            ' no backslash makes the folder Substring throw, and the error is
                            ' reported in the Catch below.
                            fileMask = itemFile.Substring(itemFile.LastIndexOf("\"c) + 1)
                            If fileMask.Contains("*") OrElse fileMask.Contains("?") Then
                                'file name with mask
                                pathMask = itemFile.Substring(0, itemFile.LastIndexOf("\"c))
                                Dim dir = New DirectoryInfo(pathMask)
                                For Each file As FileInfo In dir.GetFiles(fileMask)
                                    fileName = file.FullName
                                    For Each confItem As ModuleConfigurationItem In itemConfig
                                        fileName = fileName + String.Format("|{0}:{1}", confItem.Key, confItem.Value)
                                    Next
                                    StartupScript.Add(New ModuleConfigurationItem(SCRIPT_KEY_MERGE, fileName))
                                Next
                            Else
                                'file name without mask
                                StartupScript.Add(item)
                            End If
                        Catch ex As Exception
                            ' A failed merge entry is reported and skipped. Parsing continues with
                            ' the next line.
                            DeveloperCore.Application.ReportError("Unable to configure import file " & itemFile, ex)
                            Continue Do
                        End Try
                        Continue Do
                    End If

                    ' A "name=value" definition is stored under the token "{name}", with existing
                    ' variables expanded in the value first. Redefining a name overwrites it. A
                    ' definition without "=" is silently ignored.
                    If item.Key.Equals(SCRIPT_KEY_VARIABLE, StringComparison.OrdinalIgnoreCase) Then
                        Try

                            If item.Value.Contains("=") Then
                                key = item.Value.Substring(0, item.Value.IndexOf("="))
                                value = item.Value.Substring(item.Value.IndexOf("=") + 1)

                                Dim aVariable As String = String.Format("{{{0}}}", key)
                                For Each variable In variables
                                    value = value.Replace(variable.Key, variable.Value)
                                Next

                                If variables.ContainsKey(aVariable) Then
                                    variables.Item(aVariable) = value
                                Else
                                    variables.Add(aVariable, value)
                                End If
                            End If

                        Catch ex As Exception
                            DeveloperCore.Application.ReportError("Unable to configure a variable from " & item.Value, ex)
                        End Try
                        Continue Do
                    End If

                    ' Setting names are lowercased. Only "temp.cache.folder" has an effect, and it
                    ' reports an error when the cube rejects the folder. Other names are ignored.
                    If item.Key.Equals(SCRIPT_KEY_SETTING, StringComparison.OrdinalIgnoreCase) Then
                        Try
                            If item.Value.Contains("=") Then
                                key = item.Value.Substring(0, item.Value.IndexOf("=")).ToLower()
                                value = item.Value.Substring(item.Value.IndexOf("=") + 1)
                                If (key = "temp.cache.folder" AndAlso DataCube.Cube.SetTempFolder(value) = False) Then
                                    DeveloperCore.Application.ReportError("Unable to configure temp folder to " + value)
                                End If
                            End If
                        Catch ex As Exception
                            DeveloperCore.Application.ReportError("Unable to configure a variable from " & item.Value, ex)
                        End Try
                        Continue Do
                    End If

                    StartupScript.Add(item)

                Loop Until sr.Peek() = -1

            End Using
        Catch ex As Exception
            ' Any other exception, such as a missing script file, ends parsing after reporting.
            ' Items already added remain in StartupScript.
            DeveloperCore.Application.ReportError(String.Format("Error in reading script file {0}: {1}", scriptFile, ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Splits the item value on "|". The first part is the value, and each later part is parsed
    ''' into a fresh configuration. For example, "a.ifc|k:v" gives "a.ifc" and one parsed entry. A
    ''' null item or blank value gives an empty string and an empty configuration, so config is
    ''' never Nothing afterward.
    ''' </summary>
    Public Shared Sub GetStartupScriptItemValueAndConfiguration(item As ModuleConfigurationItem, ByRef value As String, ByRef config As ModuleConfiguration)
        If item IsNot Nothing AndAlso String.IsNullOrWhiteSpace(item.Value) = False Then
            Dim parameters As String() = item.Value.Split("|"c)
            value = parameters(0)

            config = New ModuleConfiguration()
            If parameters.Length > 1 Then
                For p As Integer = 1 To parameters.Length - 1
                    config.ParseAndAdd(parameters(p))
                Next
            End If
        Else
            value = String.Empty
            config = New ModuleConfiguration()
        End If
    End Sub

#End Region

End Class
