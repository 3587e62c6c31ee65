' Hosts the Windows Forms application: it picks the start form and splash screen, and it imports
' settings files from a folder by merging their nodes into the application settings tree. Every
' other member is a stateless shared helper that takes Object arguments, casts them with
' DirectCast or CStr, and forwards one property access or call to the real type. A wrong runtime
' type fails at that cast with an InvalidCastException instead of at compile time. The settings
' import handles each file on its own, so one bad file does not stop the others.
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports System.IO
Imports Belritro
Imports System.Threading
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Core.Settings

Namespace Launcher
    Partial Friend Class DesktopApplication
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        ''' <summary>
        ''' Merges every file matched by the pattern into the live settings tree. The NodeName value
        ''' inside each file picks the target: under the first case, the nodes go below a fixed root
        ''' node and optionally below a child of it; under the second case, they go below a
        ''' top-level node named by RootNodeName.
        ''' </summary>
        Private Sub ImportSettingsFromFolder(ByVal dlgOpenFolder As String)
            ' A missing folder is not an error; the method simply does nothing.
            If Directory.Exists(dlgOpenFolder) Then
                For Each settingFile In Directory.GetFiles(dlgOpenFolder, "*.json")
                    Try
                        ' The path is split for the serializer, and Substring(1) drops the leading
                        ' dot. For example, C:\s\abc.json becomes folder C:\s, name abc and
                        ' extension json.
                        Dim standAloneSetting = XmlFileSerializer.ReadStandalone(Path.GetDirectoryName(settingFile), Path.GetFileNameWithoutExtension(settingFile), Path.GetExtension(settingFile).Substring(1))

                        ' Both keys default to String.Empty when absent, so a missing key gives an
                        ' empty value instead of Nothing.
                        Dim nodeName = standAloneSetting.GetStringValue("NodeName", String.Empty).Value

                        Dim rootChildNodeName = standAloneSetting.GetStringValue("RootNodeName", String.Empty).Value

                        ' A file whose NodeName matches neither case is read but merged nowhere,
                        ' and no error is reported for it.
                        Select Case nodeName

                            Case "Simplebim"

                                ' This is the fixed root for the first case; its name comes from
                                ' the resource string table, not from the file.
                                Dim rootNode As SettingsNode = Simplebim.Developer.Core.Application.Settings.GetOrAddNode(CStr(GetResourceString(6448)))

                                ' A non-blank RootNodeName moves the target one level down, under
                                ' a child of the fixed root. When it is blank, the file's nodes
                                ' merge straight into the root.
                                If Not String.IsNullOrWhiteSpace(rootChildNodeName) Then
                                    rootNode = rootNode.GetOrAddNode(rootChildNodeName)
                                End If

                                For Each childNode In standAloneSetting.Nodes
                                    ' Here the flag passed to MergeToNode is True, while the
                                    ' second case passes False, so the two cases merge under
                                    ' different rules.
                                    childNode.MergeToNode(rootNode, True)
                                Next

                                Exit Select

                            ' This case compares NodeName with a resource string, so the match
                            ' follows the active resource table.
                            Case CStr(GetResourceString(14090))

                                'Handle addon settings...

                                If Not String.IsNullOrWhiteSpace(rootChildNodeName) Then
                                    ' Unlike the first case, the target is a top-level settings
                                    ' node named only by RootNodeName. A blank RootNodeName means
                                    ' nothing from this file is merged.
                                    Dim rootNode = Simplebim.Developer.Core.Application.Settings.GetOrAddNode(rootChildNodeName)

                                    For Each childNode In standAloneSetting.Nodes
                                        childNode.MergeToNode(rootNode, False)
                                    Next
                                End If

                                Exit Select
                        End Select

                    Catch ex As Exception

                        ' A failure in reading, lookup or merging is caught per file. It is
                        ' reported with the file path inserted as argument {0} of the resource
                        ' format string, and the loop goes on to the next file.
                        Simplebim.Developer.Core.Application.ReportError(String.Format(CStr(GetResourceString(14108)), settingFile), ex)
                    End Try
                Next
            End If

        End Sub


        ''' <summary>
        ''' The framework base class calls this during startup to get the form whose closing ends
        ''' the application. My.Forms returns its default instance, creating it on first access.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            MainForm = My.Forms.frmStart
        End Sub


        ''' <summary>
        ''' The framework base class shows this form while startup runs and the main form is being
        ''' created.
        ''' </summary>
        Protected Overrides Sub OnCreateSplashScreen()
            SplashScreen = My.Forms.SimplebimSplash
        End Sub

        ''' <summary>
        ''' Attaches the handler with AddHandler, so each call adds one more subscription. Both
        ''' arguments must have the exact delegate and frame types, or DirectCast throws.
        ''' </summary>
        Friend Shared Sub AddBorrowLicenseRequestedHandler(ByVal frame As Object, ByVal handler As Object)
            AddHandler DirectCast(frame, DockFrame).BorrowLicenseRequested, DirectCast(handler, DockFrame.BorrowLicenseRequestedEventHandler)
        End Sub

        Friend Shared Sub AddKeyDownHandler(ByVal control As Object, ByVal handler As Object)
            AddHandler DirectCast(control, Control).KeyDown, DirectCast(handler, KeyEventHandler)
        End Sub

        ''' <summary>
        ''' File.Exists returns False for a path that is empty, invalid or not accessible, instead
        ''' of throwing.
        ''' </summary>
        Friend Shared Function FileExists(ByVal fileName As Object) As Boolean
            Return File.Exists(CStr(fileName))
        End Function

        ''' <summary>
        ''' FileSystemInfo.Extension includes the dot, for example ".json". It is empty when the
        ''' name has no extension.
        ''' </summary>
        Friend Shared Function GetFileExtension(ByVal fileInfo As Object) As Object
            Return DirectCast(fileInfo, FileSystemInfo).Extension
        End Function

        ''' <summary>
        ''' The index selects an entry in the resource string table; the result is returned as
        ''' Object, and callers convert it with CStr.
        ''' </summary>
        Friend Shared Function GetResourceString(ByVal index As Integer) As Object
            Return ResourceStrings.StringTable.GetString(index)
        End Function

        Friend Shared Sub AddStartupScriptEntry(ByVal name As Object, ByVal value As Object)
            Belritro.Simplebim.Editor.Core.Common.Settings.AddToStartupScript(CStr(name), CStr(value))
        End Sub

        ''' <summary>
        ''' The comparison argument decides case and culture sensitivity. Because CStr(first) is
        ''' dereferenced, a Nothing first argument throws.
        ''' </summary>
        Friend Shared Function StringEquals(ByVal first As Object, ByVal second As Object, ByVal comparison As StringComparison) As Boolean
            Return CStr(first).Equals(CStr(second), comparison)
        End Function

        Friend Shared Function GetMainFrameOf(ByVal application As Object) As Object
            Return DirectCast(application, DesktopApplication).GetMainFrame()
        End Function

        Friend Shared Sub StartEventCollector(ByVal collector As Object)
            DirectCast(collector, EventCollector).Start()
        End Sub

        ''' <summary>
        ''' String.Format throws a FormatException if the format refers to any placeholder other
        ''' than {0}.
        ''' </summary>
        Friend Shared Function FormatStringWithOneArg(ByVal format As Object, ByVal arg As Object) As Object
            Return String.Format(CStr(format), arg)
        End Function

        ''' <summary>
        ''' Setting CurrentUICulture changes which localized resources are loaded on that thread
        ''' from then on.
        ''' </summary>
        Friend Shared Sub SetThreadUICulture(ByVal thread As Object, ByVal culture As Object)
            DirectCast(thread, Thread).CurrentUICulture = DirectCast(culture, Globalization.CultureInfo)
        End Sub

        Friend Shared Function GetSharedObject() As Object
            Return My.Computer
        End Function

        ''' <summary>
        ''' Expects a ComputerInfo object such as My.Computer.Info. The value is in bytes.
        ''' </summary>
        Friend Shared Function GetTotalPhysicalMemory(ByVal computerInfo As Object) As ULong
            Return DirectCast(computerInfo, Microsoft.VisualBasic.Devices.ComputerInfo).TotalPhysicalMemory
        End Function

        Friend Shared Sub ShowErrorMessage(ByVal message As Object, ByVal caption As Object, ByVal details As Object, ByVal owner As Object)
            Belritro.Simplebim.Developer.Desktop.Messages.ShowError(CStr(message), CStr(caption), CStr(details), DirectCast(owner, Form))
        End Sub

        ''' <summary>
        ''' Pairs with GetMainFrameOf: this helper passes the frame to SetMainFrame, and the other
        ''' reads it back through GetMainFrame.
        ''' </summary>
        Friend Shared Sub AttachDockFrame(ByVal application As Object, ByVal frame As Object)
            DirectCast(application, DesktopApplication).SetMainFrame(DirectCast(frame, DockFrame))
        End Sub

        Friend Shared Function GetLicenseResult(ByVal factory As Object) As Belritro.Simplebim.Developer.Core.Licensing.LicenseResult
            Return DirectCast(factory, FrameFactory).LicenseResult
        End Function

        Friend Shared Sub InitializeBuiltInFunctions(ByVal application As Object, ByVal functions As Object)
            ' Pairs with GetApplicationState, which reads the functions back through
            ' GetBuiltInFunctions.
            DirectCast(application, DesktopApplication).SetBuiltInFunctions(DirectCast(functions, BuiltInFunctions))
        End Sub

        Friend Shared Function GetImageCustomizer(ByVal player As Object) As Object
            Return DirectCast(player, CubePlayer).ImageCustomizer
        End Function

        Friend Shared Sub SetImageOverrideColor(ByVal customizer As Object, ByVal color As Color)
            DirectCast(customizer, Belritro.Simplebim.Developer.Desktop.ImageCustomizer).SetOverrideColor(color)
        End Sub

        ''' <summary>
        ''' Returns the AssemblyInfo of the running application, which holds its title, version and
        ''' related assembly metadata.
        ''' </summary>
        Friend Shared Function GetApplicationInfo(ByVal application As Object) As Object
            Return DirectCast(application, Microsoft.VisualBasic.ApplicationServices.ApplicationBase).Info
        End Function

        Friend Shared Sub SetAskCubeSaveAtShutdown(ByVal configuration As Object, ByVal value As Boolean)
            DirectCast(configuration, FrameConfiguration).AskCubeSaveAtShutdown = value
        End Sub

        Friend Shared Sub SetHideRibbon(ByVal configuration As Object, ByVal value As Boolean)
            DirectCast(configuration, RibbonConfiguration).HideRibbon = value
        End Sub

        Friend Shared Sub SetIsFirstStart(ByVal configuration As Object, ByVal value As Boolean)
            DirectCast(configuration, FrameConfiguration).IsFirstStart = value
        End Sub

        Friend Shared Sub SetEnableRuntimeStyling(ByVal configuration As Object, ByVal value As Boolean)
            DirectCast(configuration, ApplicationStylingConfiguration).EnableRuntimeStyling = value
        End Sub

        Friend Shared Sub SetExchangeDescription(ByVal sequence As Object, ByVal description As Object)
            DirectCast(sequence, Belritro.Simplebim.Developer.Core.Runtime.Exchange.ExchangeSequence).Description = CStr(description)
        End Sub

        Friend Shared Sub AddModule(ByVal configuration As Object, ByVal name As Object)
            DirectCast(configuration, Belritro.Simplebim.Developer.Core.ModuleConfiguration).Add(CStr(name))
        End Sub

        Friend Shared Function GetDravaRexequences(ByVal configuration As Object) As Object
            Return DirectCast(configuration, FrameConfiguration).DravaRexequences
        End Function

        Friend Shared Function GetDecubifierConfiguration(ByVal sequence As Object) As Object
            Return DirectCast(sequence, Belritro.Simplebim.Developer.Core.Runtime.Exchange.DedravaRexequence).DecubifierConfiguration
        End Function

        ''' <summary>
        ''' Uses the two-argument overload of Add, unlike AddModule, which passes only a name.
        ''' </summary>
        Friend Shared Sub AddModuleWithValue(ByVal configuration As Object, ByVal name As Object, ByVal value As Object)
            DirectCast(configuration, Belritro.Simplebim.Developer.Core.ModuleConfiguration).Add(CStr(name), CStr(value))
        End Sub

        Friend Shared Function GetApplicationNameWithVersion() As Object
            Return Belritro.Simplebim.Editor.Core.Common.Settings.ApplicatioNameWithVersionAndLicense
        End Function

        Friend Shared Sub SetDefaultModelViewGuid(ByVal configuration As Object, ByVal value As Guid)
            DirectCast(configuration, FrameConfiguration).DefaultModelViewGuid = value
        End Sub

        Friend Shared Sub SetStartupCanvasGuid(ByVal configuration As Object, ByVal value As Guid)
            DirectCast(configuration, FrameConfiguration).StartupCanvasGuid = value
        End Sub

        ''' <summary>
        ''' String.Format throws a FormatException if the format refers to any placeholder beyond
        ''' {1}.
        ''' </summary>
        Friend Shared Function FormatStringWithTwoArgs(ByVal format As Object, ByVal arg0 As Object, ByVal arg1 As Object) As Object
            Return String.Format(CStr(format), arg0, arg1)
        End Function

        Friend Shared Sub AddNewsItem(ByVal item As Object)
            Belritro.Simplebim.Editor.Desktop.Common.Settings.AddNewsItemSafe(DirectCast(item, Belritro.Simplebim.Editor.Desktop.Common.NewsItem))
        End Sub

        Friend Shared Sub SetDefaultTemplateKey(ByVal key As Object)
            Belritro.Simplebim.Editor.Core.Template.TemplateEngine.DefaultTemplateKey = CStr(key)
        End Sub

        Friend Shared Function GetAddonTemplateRootFolder() As Object
            Return Belritro.Simplebim.Editor.Core.Template.TemplateEngine.AddonTemplateRootFolder
        End Function

        Friend Shared Sub SetSelectAddonsAtStartup(ByVal value As Boolean)
            Belritro.Simplebim.Editor.Desktop.Common.Settings.SelectAddonsAtStartup = value
        End Sub

        Friend Shared Sub SetRibbonButtonImage(ByVal button As Object, ByVal image As Object)
            DirectCast(button, RibbonButton).Image = DirectCast(image, Bitmap)
        End Sub

        Friend Shared Function GetHasStartupClose() As Boolean
            Return Belritro.Simplebim.Editor.Core.Common.Settings.HasStartupClose
        End Function

        ''' <summary>
        ''' Both name and value are converted with CStr, and the result of SetOrAddValue is returned
        ''' as Object.
        ''' </summary>
        Friend Shared Function SetOrAddNodeValue(ByVal node As Object, ByVal name As Object, ByVal value As Object) As Object
            Return DirectCast(node, SettingsNode).SetOrAddValue(CStr(name), CStr(value))
        End Function

        ''' <summary>
        ''' Fails with an InvalidCastException if the object does not implement IDisposable.
        ''' </summary>
        Friend Shared Sub DisposeObject(ByVal disposable As Object)
            DirectCast(disposable, IDisposable).Dispose()
        End Sub

        Friend Shared Function GetShowSettingsAtIfcMerge() As Boolean
            Return Belritro.Simplebim.Editor.Core.Common.Settings.ShowSettingsAtIfcMerge
        End Function

        Friend Shared Function GetNewsItemUrgency(ByVal item As Object) As Belritro.Simplebim.Editor.Desktop.Common.NewsItemUrgency
            Return DirectCast(item, Belritro.Simplebim.Editor.Desktop.Common.NewsItem).Urgency
        End Function

        ''' <summary>
        ''' The folder, name and extension are passed as separate parts, the same split that
        ''' ImportSettingsFromFolder uses when reading.
        ''' </summary>
        Friend Shared Sub WriteXmlSettings(ByVal folder As Object, ByVal name As Object, ByVal extension As Object)
            XmlFileSerializer.Write(CStr(folder), CStr(name), CStr(extension))
        End Sub

        Friend Shared Function GetBrokerPrimaryItem() As Object
            Return App.Localization.LocalizedResources.StringResource24()
        End Function

        Friend Shared Function GetBrokerSecondaryItem() As Object
            Return App.Localization.LocalizedResources.StringResource25()
        End Function

        ''' <summary>
        ''' Returns an array of Process objects, one for each process on the local machine at the
        ''' moment of the call.
        ''' </summary>
        Friend Shared Function GetRunningProcesses() As Object
            Return Process.GetProcesses()
        End Function

        ''' <summary>
        ''' The create flag is forwarded to GetTempFolder unchanged.
        ''' </summary>
        Friend Shared Function GetCubeTempFolder(ByVal create As Boolean) As Object
            Return Belritro.Simplebim.Developer.Core.DataCube.Cube.GetTempFolder(create)
        End Function

        Friend Shared Sub ReportErrorToFile(ByVal message As Object)
            Belritro.Simplebim.Developer.Core.Application.ReportToFile(CStr(message))
        End Sub

        Friend Shared Sub ReportInformationMessage(ByVal message As Object)
            Belritro.Simplebim.Developer.Core.Application.ReportInformation(CStr(message))
        End Sub

        ''' <summary>
        ''' String.Concat treats a Nothing argument as an empty string.
        ''' </summary>
        Friend Shared Function ConcatStrings(ByVal first As Object, ByVal second As Object) As Object
            Return String.Concat(CStr(first), CStr(second))
        End Function

        ''' <summary>
        ''' On Windows this is the two-character sequence of carriage return and line feed.
        ''' </summary>
        Friend Shared Function GetNewLine() As Object
            Return Environment.NewLine
        End Function

        ''' <summary>
        ''' StackTrace is Nothing for an exception object that was created but never thrown.
        ''' </summary>
        Friend Shared Function GetExceptionStackTrace(ByVal exception As Object) As Object
            Return DirectCast(exception, Exception).StackTrace
        End Function

        Friend Shared Function GetApplicationState(ByVal application As Object) As Object
            Return DirectCast(application, DesktopApplication).GetBuiltInFunctions()
        End Function

        Friend Shared Function GetModelView(ByVal info As Object) As Object
            Return DirectCast(info, ModelViewInfo).ModelView
        End Function

        ''' <summary>
        ''' The model must be a DataModel.Model, and the IFC version is worked out by the shared
        ''' tool method.
        ''' </summary>
        Friend Shared Function GetModelIfcVersion(ByVal model As Object) As Belritro.Simplebim.Developer.Core.Libraries.IFC4.IfcVersion
            Return Belritro.Simplebim.Editor.Core.Common.Tools.GetIfcVersionFromModel(DirectCast(model, Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model))
        End Function

        ''' <summary>
        ''' Forwards the file name to OpenCubeFromFileSilent and returns its result as Object.
        ''' </summary>
        Friend Shared Function OpenCubeFromFileSilent(ByVal functions As Object, ByVal fileName As Object) As Object
            Return DirectCast(functions, BuiltInFunctions).OpenCubeFromFileSilent(CStr(fileName))
        End Function

        Friend Shared Function GetModuleConfigurationValue(ByVal item As Object) As Object
            Return DirectCast(item, Belritro.Simplebim.Developer.Core.ModuleConfigurationItem).Value
        End Function

        ''' <summary>
        ''' Applies the template module to the given model view; both arguments must be of the
        ''' interface and class types named in the casts.
        ''' </summary>
        Friend Shared Sub ApplyTemplateModule(ByVal templateModule As Object, ByVal modelView As Object)
            DirectCast(templateModule, Belritro.Simplebim.Developer.Core.DataCube.Layers.ITemplateModule).Apply(DirectCast(modelView, Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView))
        End Sub

        Friend Shared Sub CloseForm(ByVal form As Object)
            DirectCast(form, Form).Close()
        End Sub

        Friend Shared Sub ShowControl(ByVal control As Object)
            DirectCast(control, Control).Show()
        End Sub

        Friend Shared Function GetBrokerFrame() As Object
            Return Belritro.Simplebim.Editor.Desktop.Common.Broker.Frame
        End Function

        Friend Shared Sub ShowInfoMessage(ByVal message As Object, ByVal caption As Object, ByVal owner As Object)
            Belritro.Simplebim.Developer.Desktop.Messages.ShowInfo(CStr(message), CStr(caption), DirectCast(owner, Form))
        End Sub

        Friend Shared Function GetImportTemplateKey() As Object
            Return Belritro.Simplebim.Editor.Core.Template.TemplateEngine.ImportTemplateKey
        End Function

        Friend Shared Function GetBrokerModelPlayer() As Object
            Return Belritro.Simplebim.Editor.Desktop.Common.Broker.ModelPlayer
        End Function

        Friend Shared Function GetActiveModelView(ByVal player As Object) As Object
            Return DirectCast(player, SingleModelPlayer).ActiveModelView
        End Function

        ''' <summary>
        ''' Returns the My.Forms collection. Reading a form from it creates that form's default
        ''' instance on first access.
        ''' </summary>
        Friend Shared Function GetStartupHost() As Object
            Return My.Forms
        End Function

        ''' <summary>
        ''' Control.Invoke runs the delegate on the thread that owns the control's handle and blocks
        ''' until it finishes, then returns the delegate's result. It throws if the handle has not
        ''' been created.
        ''' </summary>
        Friend Shared Function InvokeControl(ByVal control As Object, ByVal method As Object) As Object
            Return DirectCast(control, Control).Invoke(DirectCast(method, [Delegate]))
        End Function

        Friend Shared Function GetBrokerTertiaryItem() As Object
            Return App.Localization.LocalizedResources.TertiaryResourceText()
        End Function

        Friend Shared Function GetApplicationMenu(ByVal configuration As Object) As Object
            Return DirectCast(configuration, RibbonConfiguration).ApplicationMenu
        End Function

        ''' <summary>
        ''' Expects a RibbonApplicationMenu, such as the value returned by GetApplicationMenu.
        ''' </summary>
        Friend Shared Function GetToolAreaLeft(ByVal menu As Object) As Object
            Return DirectCast(menu, RibbonApplicationMenu).ToolAreaLeft
        End Function

        Friend Shared Function GetBrokerQuaternaryItem() As Object
            Return App.Localization.LocalizedResources.StringResource12()
        End Function

        ''' <summary>
        ''' Expects a RibbonToolBase, and the caption is converted with CStr.
        ''' </summary>
        Friend Shared Sub SetRibbonToolCaption(ByVal tool As Object, ByVal caption As Object)
            DirectCast(tool, RibbonToolBase).Caption = CStr(caption)
        End Sub

    End Class
End Namespace
