' Handles the end of a model file import or model open by recording it in settings, dispatching
' startup items, and applying any pending import template with a message about the outcome. Also
' shows, closes, hides and reveals the splash screen by marshalling calls onto its thread, and
' starts the help target. The _isRecentListEnabled flag gates showing and closing the splash: once
' closing succeeds it becomes True, so later calls to either do nothing.
Imports Belritro.Simplebim.Editor
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Editor.Core.Common
Imports Broker = Belritro.Simplebim.Editor.Desktop.Common.Broker
Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Launcher

    Partial Friend Class DesktopApplication
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Private Sub OnModelFileImportCompleted(sender As BuiltInFunctions, e As ModelFileImportCompletedEventArgs) Handles _builtInFunctions.ModelFileImportCompleted
            ' A cancelled import skips the settings update, startup dispatch and template
            ' handling.
            If _importCancelled Then
                Return
            End If

            Settings.FileImportDone()
            DispatchStartupItems()

            If TemplateEngine.ImportTemplate IsNot Nothing Then
                ' A message appears only when the template applies to the active model view and
                ' the import was not marked silent.
                If TemplateEngine.ApplyTemplateFromFile(GetMainFrame().ModelPlayer.ActiveModelView.ModelView, TemplateEngine.ImportTemplate.FileName) AndAlso Not TemplateEngine.ImportTemplateSilent Then
                    Dim criticalFound As Boolean = False
                    Dim errorsFound As Boolean = False
                    ' A critical error outranks plain errors, so the scan stops at the first one.
                    ' A plain error only sets a flag, and the scan goes on in case a critical
                    ' error follows.
                    For Each logitem As EventLogItemEventArgs In TemplateEventsBroker.CurrentEvents
                        If logitem.Type = EventLogItemType.CriticalError Then
                            criticalFound = True
                            Exit For
                        ElseIf logitem.Type = EventLogItemType.Error Then
                            errorsFound = True
                        End If
                    Next

                    ' The message follows that ranking: critical gives an error box, plain errors
                    ' give a warning, and no errors give an info message.
                    If criticalFound Then
                        Messages.ShowError(ResourceStrings.StringTable.GetString(8308), String.Format(ResourceStrings.StringTable.GetString(8344), TemplateEngine.ImportTemplate.Name), Broker.Frame)
                    ElseIf errorsFound Then
                        Messages.ShowWarning(ResourceStrings.StringTable.GetString(8308), CStr(FormatStringWithOneArg(ResourceStrings.StringTable.GetString(8608), TemplateEngine.ImportTemplate.Name)), Broker.Frame)
                    Else
                        ShowInfoMessage(ResourceStrings.StringTable.GetString(8308), String.Format(ResourceStrings.StringTable.GetString(8880), TemplateEngine.ImportTemplate.Name), Broker.Frame)
                    End If
                End If

                ' The template key and silent flag are cleared whether or not the template
                ' applied, so the next import does not reuse them.
                TemplateEngine.ImportTemplateKey = String.Empty
                TemplateEngine.ImportTemplateSilent = False
            ElseIf CStr(GetImportTemplateKey()) = ResourceStrings.StringTable.GetString(9014) Then
                TemplateEngine.ImportTemplateKey = String.Empty
            End If
        End Sub

        Private Sub OnModelOpenCompleted(sender As BuiltInFunctions, e As EventArgs) Handles _builtInFunctions.CubeOpenCompleted
            ' The include/exclude engine for the active model view is rebuilt and reloaded before
            ' the open is marked done.
            IncludeExcludeEngine.CreateEngine(CType(GetActiveModelView(GetBrokerModelPlayer()), ModelViewInfo).ModelView).Reload()
            Settings.FileOpenDone()
            DispatchStartupItems()
        End Sub

        Private Sub ShowSplash()
            If Not _isRecentListEnabled Then
                ' The delegate targets Configure on the splash form held by the startup host's
                ' forms.
                Dim cw As SplashConfigureHandler = AddressOf CType(GetStartupHost(), My.MyProject.MyForms).SimplebimSplash.Configure

                ' The three slots are passed to Configure in order: bitmap, width, then height.
                Dim args = New Object(2) {}
                args(0) = _aboutBitmap
                args(1) = _splashWidth
                args(2) = _splashHeight
                ' Invoke runs Configure on the splash screen's own thread.
                AppHost.MyServices.Application.SplashScreen.Invoke(cw, args)
            End If
        End Sub

        Private Sub CloseSplash()
            If Not _isRecentListEnabled Then
                Try
                    ' CloseMe runs on the splash thread before the form is disposed and released.
                    ' If any step throws, the error is reported and the flag stays False.
                    AppHost.MyServices.Application.SplashScreen.Invoke(New EventHandler(AddressOf CType(AppHost.MyServices.Application.SplashScreen, SimplebimSplash).CloseMe))
                    AppHost.MyServices.Application.SplashScreen.Dispose()
                    AppHost.MyServices.Application.SplashScreen = Nothing
                    _isRecentListEnabled = True
                Catch ex As Exception
                    Belritro.Simplebim.Developer.Core.Application.ReportError(ResourceStrings.StringTable.GetString(9048), ex)
                End Try
            End If
        End Sub

        Private Sub HideSplash()
            ' HideMe runs on the splash thread, and this is not gated by _isRecentListEnabled.
            AppHost.MyServices.Application.SplashScreen.Invoke(New EventHandler(AddressOf CType(AppHost.MyServices.Application.SplashScreen, SimplebimSplash).HideMe))
        End Sub

        Private Sub RevealSplash()
            InvokeControl(AppHost.MyServices.Application.SplashScreen, New EventHandler(AddressOf CType(AppHost.MyServices.Application.SplashScreen, SimplebimSplash).ShowMe))
        End Sub

        Private Sub OpenHelp(url As String)
            If Not String.IsNullOrWhiteSpace(HelpUrl) Then
                ' HelpUrl is what gets started, with url passed as its argument. Close frees the
                ' process handle without waiting for it to exit.
                System.Diagnostics.Process.Start(HelpUrl, url).Close()
            End If
        End Sub
    End Class

End Namespace
