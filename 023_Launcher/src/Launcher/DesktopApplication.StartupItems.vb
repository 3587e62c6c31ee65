' Runs a startup script and reports startup failures. Each call to DispatchStartupItems takes the
' next script item from Settings, opens a report group for it and runs the action that matches the
' item's lowercased key. Synchronous actions mark the item done in Settings and recurse to the
' next item, while export re-enters the chain through OnModelFileExportCompleted. The
' _licenseChecked field records whether a report group opened by the dispatcher is still open.
' ReportUnhandledException writes a recovery log when the script ends by closing the application;
' otherwise it asks the user whether to copy crash details to the clipboard.
Imports App.Localization
Imports Broker = Belritro.Simplebim.Editor.Desktop.Common.Broker
Imports Forms = System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Editor.Core
Imports Belritro.Simplebim.Editor.Core.Common

Namespace Launcher
Partial Friend Class DesktopApplication
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    ''' <summary>
    ''' Picks one of two paths. When the startup script closes the application, the failure is
    ''' logged to the script's fail log file without any dialog. Otherwise the user is asked, and
    ''' the crash details may go to the clipboard.
    ''' </summary>
    Private Sub ReportUnhandledException(ByVal unhandledException As Exception)
        If GetHasStartupClose() Then
            Try
                Dim logFile As String = String.Empty
                Dim nextItem As ModuleConfigurationItem = Nothing
                ' Without a fail log file, Exit Try skips every report below, so the failure is
                ' recorded nowhere.
                If Not Settings.TryGetStartupFailLogFile(logFile) Then
                    Exit Try
                End If
                ' The earlier file target is handled first. The next call then points reporting at
                ' the fail log, so the group of entries below lands in that file.
                If Application.IsReportingToFile Then
                    ReportErrorToFile(String.Empty)
                End If
                ReportErrorToFile(logFile)
                Application.ReportError(String.Format("Cannot run AltalinBIM due to a critical startup error. This error occurred while starting version {0}", AppName))
                ' The group collects the versions, script position, exception message and stack
                ' trace, and it is closed before the final ReportToFile call.
                Application.StartReportGroup("Startup Failure - Recovery Attempt")
                Application.ReportInformation(String.Format("Active tool before startup failure: {0}", _startupFile))
                ' Names the script step that follows, if there is one, so the log shows where the
                ' script stood when it failed.
                If Settings.TryGetNextStartupScriptItem(nextItem) Then
                    ReportInformationMessage(String.Format("Tool after startup failure: {0}", nextItem))
                End If
                Application.ReportInformation(String.Format("Unhandled exception occurred: {0}", unhandledException.Message))
                Application.ReportInformation(String.Format("Stack trace: {0}{1}", Environment.NewLine, unhandledException.StackTrace))
                Application.EndReportGroup()
                Application.ReportToFile(String.Empty)
            Catch ex As Exception
                ' silently fail after the first exception
            End Try
        Else
            ' Only a Yes answer goes on; any other result leaves the method with nothing copied.
            If MsgBox(String.Format(LocalizedResources.StringResource38, AppName, Environment.NewLine, unhandledException.Message), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, String.Format(LocalizedResources.StringResource02, AppName)) <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            ' Builds one clipboard text: the version line, the last project path, the OS version
            ' and physical memory, then a blank line, the exception message and its stack trace.
            Helpers.CopyToClipboard(String.Format(CStr(GetResourceString(1476)), AppName) & Environment.NewLine &
                         String.Format(CStr(GetResourceString(1540)), _lastProjectPath) & Environment.NewLine &
                         String.Format("Platform: {0}", FrameFactory.OsVersion) & Environment.NewLine &
                         String.Format("Physical memory: {0}", Application.MemoryToString(CLng(My.Computer.Info.TotalPhysicalMemory))) & Environment.NewLine &
                         Environment.NewLine &
                         unhandledException.Message &
                         CStr(GetNewLine()) &
                         CStr(GetExceptionStackTrace(unhandledException)), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs one startup script step. Synchronous steps mark themselves done and call this method
    ''' again for the next step. Import, open, close and unknown steps end the chain here. Export
    ''' continues through OnModelFileExportCompleted once the export finishes.
    ''' </summary>
    Private Sub DispatchStartupItems()
        Dim item As ModuleConfigurationItem = Nothing
        Dim decubifier As DedravaRexequence
        Dim toolName As String = Nothing
        Dim tool As ITemplateModule = Nothing
        Dim configuration As Belritro.Simplebim.Developer.Core.ModuleConfiguration = Nothing
        Dim setToolFile As String = Nothing
        Dim templateFile As String = Nothing
        Dim modelIfcVersion As IfcVersion
        Dim activeView As ModelView

        ' When no item is left, the method returns at once, so the recursion ends here without
        ' opening or closing a report group.
        If Not Settings.TryGetNextStartupScriptItem(False, item) Then
            Exit Sub
        End If
        ' A recursive call closes its caller's still-open group before opening its own, so the
        ' groups do not nest.
        If _licenseChecked Then
            Application.EndReportGroup(0)
            _licenseChecked = False
        End If
        Application.StartReportGroup(CStr(GetResourceString(7220)) & item.ToString())
        _licenseChecked = True

        ' Keys are compared lowercased against resource strings, and a key that matches none of
        ' them falls to Case Else.
        Dim scriptKey As String = item.Key.ToLower

        Select Case scriptKey
            Case CStr(GetResourceString(48))
                ' After startup the import runs at once. Before it, only the file and the
                ' DravaRexequence Guid are stored in the frame configuration and a message is
                ' reported. Either way, no Done call or recursion follows.
                If Settings.ApplicationStartupCompleted Then
                    DirectCast(GetApplicationState(Me), BuiltInFunctions).ImportModelFromFile(item.Value, GetMainFrame().Configuration.DravaRexequences(New Guid(CStr(GetResourceString(4192)))), New Guid(CStr(GetResourceString(5274))))
                Else
                    GetMainFrame().Configuration.StartupImportFile = item.Value
                    DirectCast(GetMainFrameOf(Me), DockFrame).Configuration.StartupDravaRexequenceGuid = New Guid(CStr(GetResourceString(4192)))
                    Application.ReportInformation("Importing file: " & item.Value)
                End If
            Case CStr(GetResourceString(78))
                ' Takes the active view, picks the DedravaRexequence registered under a fixed
                ' Guid, configures it for the model's IFC version and sets the export rows before
                ' exporting to item.Value.
                activeView = DirectCast(GetModelView(GetMainFrame().ModelPlayer.ActiveModelView), ModelView)
                decubifier = Belritro.Simplebim.Editor.Desktop.Common.Broker.Frame.Configuration.DedravaRexequences(New Guid(CStr(GetResourceString(4836))))
                modelIfcVersion = GetModelIfcVersion(activeView.Model)
                Settings.ConfigureDedravaRexequence(decubifier, modelIfcVersion)
                Tools.SetExportRows(activeView)
                ' Part 021's BuiltInFunctions exports synchronously and raises no completion, so the
                ' script goes on here the way OnModelFileExportCompleted goes on.
                GetBuiltInFunctions().ExportModelToFile(activeView, item.Value, decubifier)
                OnModelFileExportCompleted(GetBuiltInFunctions(), Nothing)
            Case CStr(GetResourceString(94))
                ' Turning off the save prompt lets the frame close without asking. No Done call or
                ' recursion follows, so closing ends the script.
                SetAskCubeSaveAtShutdown(Belritro.Simplebim.Editor.Desktop.Common.Broker.Frame.Configuration, False)
                CloseForm(Belritro.Simplebim.Editor.Desktop.Common.Broker.Frame)
            Case CStr(GetResourceString(7284))
                Try
                    ' A failed delete is only reported. FileDeleteDone and the recursion run
                    ' whether or not the delete threw.
                    System.IO.File.Delete(CStr(GetModuleConfigurationValue(item)))
                Catch ex As Exception
                    Application.ReportError(CStr(FormatStringWithTwoArgs(GetResourceString(7478), item.Value, ex.Message)))
                End Try
                Settings.FileDeleteDone()
                DispatchStartupItems()
            Case CStr(GetResourceString(64))
                ' Each key is wrapped by a resource format string. If a later item formats to the
                ' same key, its value overwrites the earlier one instead of making Add throw; for
                ' example, key a with 1 and then with 2 leaves one entry holding 2.
                Dim configDict As New Dictionary(Of String, String)
                Settings.GetStartupScriptItemValueAndConfiguration(item, templateFile, configuration)
                For Each configItem As ModuleConfigurationItem In configuration
                    Dim configKey As String = String.Format(CStr(GetResourceString(7568)), configItem.Key)
                    If configDict.ContainsKey(configKey) Then
                        configDict(configKey) = configItem.Value
                    Else
                        configDict.Add(configKey, configItem.Value)
                    End If
                Next
                Template.TemplateEngine.ApplyTemplateFromFile(GetMainFrame().ModelPlayer.ActiveModelView.ModelView, templateFile, configDict)
                Settings.TemplateApplyDone()
                DispatchStartupItems()
            Case CStr(GetResourceString(7300))
                ' On failure only the tool name is reported. RunToolDone and the recursion still
                ' run, so a missing tool does not stop the script.
                If Not TryResolveStartupTool(item, toolName, tool, configuration) Then
                    Application.ReportError(String.Format(CStr(GetResourceString(7582)), toolName))
                Else
                    ' Only tools that carry a module configuration get the script's parameters. An
                    ' empty configuration is not copied, but the name entry and the bare entry are
                    ' added anyway.
                    If TypeOf tool Is IWithModuleConfiguration Then
                        If configuration.Count > 0 Then
                            configuration.Copy(DirectCast(tool, IWithModuleConfiguration).Configuration)
                        End If
                        DirectCast(tool, IWithModuleConfiguration).Configuration.Add(CStr(GetResourceString(7688)), toolName)
                        DirectCast(tool, IWithModuleConfiguration).Configuration.Add(CStr(GetResourceString(7710)))
                    End If
                    ApplyTemplateModule(tool, GetMainFrame().ModelPlayer.ActiveModelView.ModelView)
                    ' A model change reloads the active view and passes on whether reference
                    ' geometry changed. A change limited to the view only resumes the view's
                    ' events.
                    If tool.ModelChanged Then
                        GetMainFrame().ModelPlayer.ReloadActiveModelView(False, tool.ReferenceGeometryChanged)
                    Else
                        If tool.ModelViewChanged Then
                            DirectCast(GetMainFrameOf(Me), DockFrame).ModelPlayer.ActiveModelView.ModelView.ResumeEvents(False)
                        End If
                    End If
                End If
                Settings.RunToolDone()
                DispatchStartupItems()
            Case CStr(GetResourceString(7310))
                ' The merge tool is looked up by a fixed Guid.
                tool = Belritro.Simplebim.Editor.Core.Common.Broker.ModuleLoader.GetTemplate(New Guid(CStr(GetResourceString(7744))))
                If tool Is Nothing Then
                    Application.ReportError(CStr(GetResourceString(7820)))
                    ' Marks the merge done and goes on with the next step. Nothing was merged, so
                    ' the reload is skipped.
                    Settings.FileMergeDone()
                    DispatchStartupItems()
                    Exit Select
                End If
                Settings.GetStartupScriptItemValueAndConfiguration(item, setToolFile, configuration)
                ' An empty or missing set file is reported and the tool is not run. The merge is
                ' still marked done, and the reload logic below still runs.
                If String.IsNullOrWhiteSpace(setToolFile) Then
                    Application.ReportError(CStr(GetResourceString(7928)))
                ElseIf Not System.IO.File.Exists(setToolFile) Then
                    Application.ReportError(CStr(GetResourceString(7988)) & setToolFile)
                Else
                    ' Set or override tool paramters.
                    configuration.Add(CStr(GetResourceString(8090)), setToolFile)
                    configuration.Add(CStr(GetResourceString(7710)))

                    ' Ready tool.
                    configuration.Copy(DirectCast(tool, IWithModuleConfiguration).Configuration)

                    ' Run tool.
                    _importCancelled = True
                    tool.Apply(GetMainFrame().ModelPlayer.ActiveModelView.ModelView)
                End If
                ' Resets the flag that was raised around tool.Apply; on the error branches it was
                ' never raised.
                _importCancelled = False
                Settings.FileMergeDone()
                Dim nextItem As ModuleConfigurationItem = Nothing
                ' Consecutive merges share one reload, which happens only when the next item is
                ' not another merge or when no item is left. Example: merge, merge, save reloads
                ' once, after the second merge. The second argument is True at the end of the
                ' script and otherwise depends on HasStartupClose.
                If Settings.TryGetNextStartupScriptItem(nextItem) Then
                    If nextItem.Key.ToLower() <> CStr(GetResourceString(7310)) Then
                        GetMainFrame().ModelPlayer.ActiveModelView.ModelView.ReloadModel(False, Not Settings.HasStartupClose, False)
                    End If
                Else
                    GetMainFrame().ModelPlayer.ActiveModelView.ModelView.ReloadModel(False, True, False)
                End If
                DispatchStartupItems()
            Case CStr(GetResourceString(36))
                ' Mirrors the import step. Before startup completes, the file is only stored as
                ' the startup open file; after it, the file opens at once. The chain stops here in
                ' both cases.
                If Not Settings.ApplicationStartupCompleted Then
                    GetMainFrame().Configuration.StartupOpenFile = item.Value
                    Application.ReportInformation(CStr(GetResourceString(7422)) & item.Value)
                Else
                    OpenCubeFromFileSilent(GetBuiltInFunctions(), item.Value)
                End If
            Case CStr(GetResourceString(7272))
                ' Saving is synchronous, so the step is marked done and the chain goes on right
                ' away.
                GetBuiltInFunctions().SaveCubeToFile(item.Value)
                Settings.FileSaveDone()
                DispatchStartupItems()
            Case CStr(GetResourceString(7324))
                ' When a log file is active, it gets the empty-path ReportToFile call before
                ' ReportErrorToFile starts with item.Value.
                If Application.IsReportingToFile Then
                    Application.ReportToFile("")
                End If
                ReportErrorToFile(item.Value)
                Settings.StartLogDone()
                DispatchStartupItems()
            Case CStr(GetResourceString(7344))
                ' Does the same ReportToFile call as the start-log step but starts no new log.
                If Application.IsReportingToFile Then
                    Application.ReportToFile("")
                End If
                Settings.SaveLogDone()
                DispatchStartupItems()
            Case Else
                ' The warning names the unknown key. UnknownDone records it, and with no recursion
                ' the script stops at this item.
                Application.ReportWarning(String.Format(CStr(GetResourceString(8124)), item.Key))
                Settings.UnknownDone(item.Key)
        End Select

        ' Closes this call's report group and clears the flag. After a recursive call this runs
        ' only once the rest of the chain has returned.
        Application.EndReportGroup(0)
        _licenseChecked = False
    End Sub

    ''' <summary>
    ''' toolName is always set. On failure the other ByRef outputs are left unchanged.
    ''' </summary>
    Private Function TryResolveStartupTool(ByVal item As ModuleConfigurationItem, ByRef toolName As String, ByRef tool As ITemplateModule, ByRef configuration As Belritro.Simplebim.Developer.Core.ModuleConfiguration) As Boolean

        Dim name As String = Nothing
        Dim resolvedTool As ITemplateModule = Nothing
        Dim itemConfiguration As Belritro.Simplebim.Developer.Core.ModuleConfiguration = Nothing
        Settings.GetStartupScriptItemValueAndConfiguration(item, name, itemConfiguration)
        toolName = name

        ' The item value may hold a tool name or a Guid string. The item's configuration is handed
        ' out only when a tool is found.
        If Not Tools.TryGetToolByNameOrGuid(name, resolvedTool) Then
            Return False
        End If
        tool = resolvedTool
        configuration = itemConfiguration
        Return True
    End Function

    ''' <summary>
    ''' Runs on the frame's FrameLoaded event. It closes the splash, opens a help topic, then hides
    ''' the main frame before passing it to ShowControl.
    ''' </summary>
    Private Sub OnFrameShutdown(ByVal sender As DockFrame, ByVal e As EventArgs) Handles _mainFrame.FrameLoaded
        CloseSplash()
        OpenHelp(CStr(GetResourceString(8186)))
        DirectCast(GetMainFrame(), Forms.Control).Hide()
        ShowControl(GetMainFrame())
    End Sub

    ''' <summary>
    ''' Only a close with CloseReason.None asks the user. Answering No cancels the close; any other
    ''' answer or close reason lets it go ahead.
    ''' </summary>
    Private Sub OnFrameClosing(ByVal sender As DockFrame, ByVal e As FrameClosingEventArgs) Handles _mainFrame.FrameClosingForNoReason
        Select Case e.CloseReason
            Case Forms.CloseReason.None
                If Messages.ShowYesNoQuestion(String.Format(CStr(GetResourceString(8204)), Application.Name), CStr(GetResourceString(8230)), DirectCast(GetBrokerFrame(), Forms.Form)) = System.Windows.Forms.DialogResult.No Then
                    e.Cancel = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Also called directly by the export step with Nothing as the event arguments, which this body
    ''' never reads.
    ''' </summary>
    Private Sub OnModelFileExportCompleted(ByVal sender As BuiltInFunctions, ByVal e As ModelFileExportCompletedEventArgs) Handles _builtInFunctions.ModelFileExportCompleted
        Settings.FileExportDone()
        DispatchStartupItems()
    End Sub

End Class
End Namespace
