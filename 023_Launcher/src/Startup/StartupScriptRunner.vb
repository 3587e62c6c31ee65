' Runs a startup script item by item, choosing an action from each item's key in lower case:
' logging, importing a file into a new cube, applying templates or tools to the current model
' view, exporting, merging templates or deleting files. Modules come from the ModuleLoader by
' fixed or passed GUID or by tool name, and the INI constants supply default configuration to the
' file importer and exporter. The cube, model and model view are locals carried from item to item,
' so later steps that read the view rely on an earlier importfile having set it. Each recognised
' key ends with its matching Settings completion call, also after a reported error.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template
Namespace Startup
''' <summary>
''' Holds no fields, so all state for one script run lives in the locals of RunStartupScripts.
''' </summary>
Friend Class StartupScriptRunner
    ''' <summary>
    ''' importerGuid and exporterGuid must parse as GUID strings, because the file handlers pass
    ''' them to New Guid, which throws on malformed text.
    ''' </summary>
    Friend Sub RunStartupScripts(ByVal loader As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleLoader,
                                 ByVal importerGuid As String,
                                 ByVal exporterGuid As String,
                                 ByVal constants As IniConfig.IniFile)
        ' item is filled in by TryGetNextStartupScriptItem on each loop pass, and mergetemplate
        ' also asks for the following item before it reloads.
        Dim item As ModuleConfigurationItem = Nothing
        ' These locals outlive a single case, so a view created by importfile is the one that
        ' later exportfile, runtool, mergetemplate and importtemplatefromfile work on.
        Dim dataCube As Cube = Nothing, dataModel As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model = Nothing,
           dataModelView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView = Nothing, toolName As String = Nothing,
           templateModule As ITemplateModule = Nothing, configuration As ModuleConfiguration = Nothing
        Dim mergeFileName As String = Nothing, templateFileName As String = Nothing, parameterKey As String, command As String
        Dim parameterItem As ModuleConfigurationItem

        ' The loop ends only when Settings reports no further item, and keys that match no case
        ' are skipped without a completion call.
        Do While Settings.TryGetNextStartupScriptItem(item)
            ' Lower-casing makes keys match without regard to case, so "ImportFile" and
            ' "importfile" take the same branch.
            command = item.Key.ToLower
            Select Case command
                Case "startlog"
                    ' When a log file is already active, an empty name is reported first, before
                    ' switching to the name in the item value.
                    If Application.IsReportingToFile Then
                        Application.ReportToFile("")
                    End If
                    Application.ReportToFile(item.Value)
                    Settings.StartLogDone()
                Case "savelog"
                    If Application.IsReportingToFile Then
                        Application.ReportToFile("")
                    End If
                    Settings.SaveLogDone()
                Case "importfile"
                    ' The previous cube is disposed before a new one is made, so each importfile
                    ' replaces the whole model and view rather than adding to them.
                    dataCube?.Dispose()
                    dataCube = New Cube

                    dataModel = dataCube.Models.Add()

                    ' The import result is not checked here, so the model view below is attached
                    ' even when the importer reported an error.
                    GetFromFileModuleOrReportError(loader, importerGuid, item.Value, constants, dataModel)
                    ' Both GUIDs are fixed: the first picks which model view the loader supplies,
                    ' and the second is the key under which that view is added to the model.
                    dataModelView = loader.GetModelView(New Guid("{DE01BE6D-9CEF-4d97-AFC7-DB28800D0B7D}")).ModelView
                    dataModel.ModelViews.Add(dataModelView, New Guid("{95D1ABA0-16EC-4c3f-980F-15A0E89F2D51}"))
                    Settings.FileImportDone()
                Case "importtemplatefromfile"
                    ' The dictionary is rebuilt for each item, so parameters never carry over from
                    ' one template item to the next.
                    Dim templateParameters As New Dictionary(Of String, String)

                    'Get template and configuration
                    Settings.GetStartupScriptItemValueAndConfiguration(item, templateFileName, configuration)
                    For Each parameterItem In configuration
                        parameterKey = String.Format("{0}", parameterItem.Key)
                        ' Duplicate keys keep the last value: configuration items A=1 then A=2
                        ' leave templateParameters("A") = "2".
                        If templateParameters.ContainsKey(parameterKey) Then
                            templateParameters(parameterKey) = parameterItem.Value
                        Else
                            templateParameters.Add(parameterKey, parameterItem.Value)
                        End If
                    Next

                    TemplateEngine.ApplyTemplateFromFile(dataModelView, templateFileName, templateParameters)
                    Settings.TemplateApplyDone()
                Case "exportfile"
                    ' Export rows are set on the view before it is handed to the exporter.
                    Tools.SetExportRows(dataModelView)
                    SaveToFileModuleOrReportModule(loader, exporterGuid, item.Value, constants, dataModelView)
                    Settings.FileExportDone()
                Case "runtool"
                    ' toolName is set even when the lookup fails, so the error message below can
                    ' name the tool the script asked for.
                    If Not CreateToolModuleForStartupScript(item, loader, toolName, templateModule, configuration) Then
                        Application.ReportError(String.Format("Script failed. Tool not found: {0}.", toolName))
                    Else
                        ' Only modules that expose a configuration get the script settings, while
                        ' any module found is still applied below.
                        If TypeOf templateModule Is IWithModuleConfiguration Then
                            ' Script configuration is copied in only when it has entries, and
                            ' ToolName plus a bare StartupScript flag are then added in every
                            ' case.
                            If configuration.Count > 0 Then
                                configuration.Copy(CType(templateModule, IWithModuleConfiguration).Configuration)
                            End If
                            CType(templateModule, IWithModuleConfiguration).Configuration.Add("ToolName", toolName)
                            CType(templateModule, IWithModuleConfiguration).Configuration.Add("StartupScript")
                        End If

                        templateModule.Apply(dataModelView)

                        ' A changed model forces a full reload that passes on whether reference
                        ' geometry changed, while a change limited to the view only resumes its
                        ' events.
                        If templateModule.ModelChanged Then
                            dataModelView.ReloadModel(False, templateModule.ReferenceGeometryChanged, False)
                        ElseIf templateModule.ModelViewChanged Then
                            dataModelView.ResumeEvents(False)
                        End If
                    End If
                    ' Runs whether or not the tool was found.
                    Settings.RunToolDone()
                Case "mergetemplate"
                    ' The merge template module is fetched by a fixed GUID and is taken to expose
                    ' a configuration when the cast below runs.
                    templateModule = loader.GetTemplate(New Guid("{28E6C4E6-83AC-4108-8A27-9F80BD09309A}"))

                    If templateModule Is Nothing Then
                        Application.ReportError("Templatemodule not loaded.")
                        ' Continue Do skips the reload, so a missing merge template module only
                        ' gets its completion call.
                        Settings.FileMergeDone()
                        Continue Do
                    End If

                    Settings.GetStartupScriptItemValueAndConfiguration(item, mergeFileName, configuration)
                    If String.IsNullOrWhiteSpace(mergeFileName) Then
                        Application.ReportError("Script failed. No template or template filename with extension specified.")
                    ElseIf Not System.IO.File.Exists(mergeFileName) Then
                        Application.ReportError("Script failed. Template file does not exist. Filename: " & mergeFileName)
                    Else
                        ' Template and StartupScript are added before the copy, so the module
                        ' receives the file name together with the script's own settings.
                        configuration.Add("Template", mergeFileName)
                        configuration.Add("StartupScript")
                        configuration.Copy(CType(templateModule, IWithModuleConfiguration).Configuration)
                        templateModule.Apply(dataModelView)
                    End If

                    Settings.FileMergeDone()

                    ' The reload depends on what comes next: no further item reloads with the
                    ' second argument True, a next item other than mergetemplate reloads with Not
                    ' HasStartupClose, and a further mergetemplate causes no reload, so a run of
                    ' merges reloads once after the last one.
                    Dim nextItem As ModuleConfigurationItem = Nothing
                    If Not Settings.TryGetNextStartupScriptItem(nextItem) Then
                        'Close cube when script is finished
                        dataModelView.ReloadModel(False, True, False)
                    ElseIf nextItem.Key.ToLower <> "mergetemplate" Then
                        dataModelView.ReloadModel(False, Not Settings.HasStartupClose, False)
                    End If
                Case "savefile"
                    Settings.FileSaveDone()
                Case "open"
                    Settings.FileOpenDone()
                Case "deletefile"
                    ' A delete failure is reported with the exception message and the script goes
                    ' on, and FileDeleteDone still follows.
                    Try
                        System.IO.File.Delete(item.Value)
                    Catch ex As Exception
                        Application.ReportError(String.Format("File delete failed. File: {0}. Error: {1}.", item.Value, ex.Message))
                    End Try
                    Settings.FileDeleteDone()
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Resolves the tool named in the script item. toolName is always set. On failure the other
    ''' ByRef outputs keep the values the caller passed in.
    ''' </summary>
    Private Function CreateToolModuleForStartupScript(ByVal scriptItem As Belritro.Simplebim.Developer.Core.ModuleConfigurationItem,
                                             ByVal loader As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleLoader,
                                             ByRef toolName As String,
                                             ByRef toolModule As ITemplateModule,
                                             ByRef toolConfiguration As ModuleConfiguration) As Boolean

        ' Locals hold the lookup results, so the ByRef module and configuration change only when
        ' the tool is found.
        Dim name As String = Nothing, foundModule As ITemplateModule = Nothing,
            foundConfiguration As ModuleConfiguration = Nothing

        ' The item value is the tool's name or GUID, and any extra settings on the item come back
        ' as foundConfiguration.
        Settings.GetStartupScriptItemValueAndConfiguration(scriptItem, name, foundConfiguration)
        toolName = name
        If Not Tools.TryGetToolByNameOrGuid(name, loader, foundModule) Then
            Return False
        End If

        toolModule = foundModule
        toolConfiguration = foundConfiguration

        Return True
    End Function

    ''' <summary>
    ''' Adds the constants section whose name matches the module, or failing that its GUID string,
    ''' to the module's configuration. Returns False only if an exception was caught, and modules
    ''' without a configuration return True unchanged.
    ''' </summary>
    Private Function MergeModuleConfigurationWithConstants(ByVal targetModule As IModule, ByVal constants As IniConfig.IniFile, ByVal silent As Boolean) As Boolean
        Try
            If TypeOf targetModule Is IWithModuleConfiguration Then
                Dim moduleConfiguration As ModuleConfiguration = CType(targetModule, IWithModuleConfiguration).Configuration

                'Get default constants
                Dim section As IniConfig.IniFile.IniSection =
                    constants.FindSection(targetModule.Name)
                ' The name lookup wins, so a section titled with the GUID is read only when no
                ' section carries the module's name.
                If section Is Nothing Then
                    section = constants.FindSection(targetModule.Guid.ToString)
                End If

                Dim key As IniConfig.IniFile.IniSection.IniKey
                If section IsNot Nothing Then
                    For Each key In section.GetKeys()
                        ' A key with an empty value is added as a bare flag, and a key with a
                        ' value is added as a name/value pair.
                        If String.IsNullOrEmpty(key.GetValue()) Then
                            moduleConfiguration.Add(key.GetName())
                        Else
                            moduleConfiguration.Add(key.GetName(), key.GetValue())
                        End If
                    Next
                End If

                ' silent suppresses the report, and both shown callers pass True.
                If moduleConfiguration.Count > 0 And Not silent Then
                    Application.ReportModuleConfiguration("All default and startup constants for module", moduleConfiguration)
                End If
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


#Region " Default Command Handlers "

    ''' <summary>
    ''' Validates the importer in two steps, that it exists and that it is a file importer, before
    ''' it sets the file name, prepares and fills targetModel. Each failure is reported and also
    ''' returned.
    ''' </summary>
    Private Function GetFromFileModuleOrReportError(ByVal loader As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleLoader,
                                                    ByVal cubifierGuid As String,
                                                    ByVal fileName As String,
                                                    ByVal constants As IniConfig.IniFile,
                                                    ByVal targetModel As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model) As OperationResultInfo

        If Not loader.CubifierExists(New Guid(cubifierGuid)) Then
            Return ReportFailure(
                                                  "Fatal error initializing ""MessageHandler"". Cubifier with Guid: " _
                                                  & cubifierGuid & " not found.")
        End If

        Dim cubifier As ICubifierModule = loader.GetCubifier(New Guid(cubifierGuid))
        If TypeOf cubifier IsNot IFileCubifierModule Then
            Return ReportFailure(
                                                  "Fatal error initializing ""MessageHandler"". Cubifier with Guid: " _
                                                  & cubifier.Name & " is no FileCubifier.")
        End If

        Dim fileCubifier As IFileCubifierModule = CType(cubifier, IFileCubifierModule)

        ' Constants are merged before FileName and Prepare, so the defaults are already in place
        ' when the importer prepares.
        MergeModuleConfigurationWithConstants(cubifier, constants, True)

        fileCubifier.FileName = fileName
        Dim prepareInfo As PrepareResult = fileCubifier.Prepare()

        ' Cubify runs only after Prepare returns Success; any other result returns the importer's
        ' fail message without touching targetModel.
        If prepareInfo.Result <> OperationResult.Success Then
            Return ReportFailure("Failed to import file. Cubifier: " _
                                         & cubifier.Name & ". " & prepareInfo.GetFailMessage)
        End If

        fileCubifier.Cubify(targetModel)
        Return New OperationResultInfo(OperationResult.Success)
    End Function

    ''' <summary>
    ''' Follows the same checks as the import path, but has no prepare step: once the exporter is
    ''' confirmed as a file exporter it gets the constants and file name and writes sourceView
    ''' directly.
    ''' </summary>
    Private Function SaveToFileModuleOrReportModule(ByVal loader As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleLoader,
                                                     ByVal decubifierGuid As String,
                                                     ByVal fileName As String,
                                                     ByVal constants As IniConfig.IniFile,
                                                     ByVal sourceView As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView) As OperationResultInfo
        Dim decubifier As IDecubifierModule

        If Not loader.DecubifierExists(New Guid(decubifierGuid)) Then
            Return ReportFailure(
                                                  "Fatal error initializing ""MessageHandler"". Decubifier with Guid: " _
                                                  & decubifierGuid & " not found.")
        End If

        decubifier = loader.GetDecubifier(New Guid(decubifierGuid))

        If TypeOf decubifier IsNot IFileDecubifierModule Then
            Return ReportFailure(
                                                 "Fatal error initializing ""MessageHandler"". Decubifier with Guid: " _
                                                 & decubifier.Name & " is no FileDecubifier.")
        End If

        Dim fileDecubifier As IFileDecubifierModule = CType(decubifier, IFileDecubifierModule)

        MergeModuleConfigurationWithConstants(decubifier, constants, True)

        fileDecubifier.FileName = fileName
        fileDecubifier.Decubify(sourceView)

        Return New OperationResultInfo(OperationResult.Success)
    End Function

    ''' <summary>
    ''' Reports the message and returns a Failed result that carries the same text, so callers can
    ''' pass it on with a single Return.
    ''' </summary>
    Private Function ReportFailure(ByVal message As String) As OperationResultInfo
        Application.ReportError(message)
        Return New OperationResultInfo(OperationResult.Failed, message)
    End Function

#End Region

End Class
End Namespace
