' Performs the whole desktop start-up in one Boolean function: every failure path it checks closes
' the splash screen and returns False, and reaching the end returns True. It starts an event
' collector, calls ConfigureDllDirectory and LoadVersionInfo, fills the shared broker and override
' settings, reads the settings file and any import folders, then settles culture, logging options
' and the licence mode. The licence mode decides which image entry and allow lists reach the frame
' factory. The resulting main frame's configuration then receives exchange sequences, IFC export
' and merge options, model views, news and template folders, and the events collected along the
' way choose the application menu button image.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports AppHost
Imports App.Localization
Imports FileScanning
Imports ImageModels
Imports ResourceStrings
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Editor
Imports Belritro.Simplebim.Editor.Core.Template
Imports CoreApplication = Belritro.Simplebim.Developer.Core.Application
Imports CoreCommon = Belritro.Simplebim.Editor.Core.Common
Imports DesktopCommon = Belritro.Simplebim.Editor.Desktop.Common
Imports SimplebimCore = Belritro.Simplebim.Developer.Core

Namespace Launcher
    Partial Friend Class DesktopApplication
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        ''' <summary>
        ''' Nothing set on the shared brokers before an early False return is undone, so a failure
        ''' leaves the settings applied up to that point in place.
        ''' </summary>
        Private Function InitializeApplication() As Boolean

            ' Stays Nothing unless a licence-mode scan fills it; whether it is Nothing later
            ' decides the default model view GUID and the flag passed to ConfigureRibbon.
            Dim imageEntry As ImageEntry = Nothing
            ' Started before any other step so that events raised anywhere in start-up are
            ' gathered; it is stopped near the end and its contents are copied into
            ' _eventLogItems.
            Dim traceCollector As New EventCollector()
            StartEventCollector(traceCollector)
            Dim traceGroup As New SimplebimCore.ReportGroup(StringTable.GetString(108))

            ' The two block lists are passed unchanged to whichever GetDockFrame call runs, while
            ' the matching allow lists may stay Nothing.
            Dim assemblyBlockList As New List(Of String)
            assemblyBlockList.Add(StringTable.GetString(146))
            assemblyBlockList.Add(StringTable.GetString(176))
            assemblyBlockList.Add(StringTable.GetString(206))
            assemblyBlockList.Add(StringTable.GetString(252))
            assemblyBlockList.Add(StringTable.GetString(296))
            assemblyBlockList.Add(StringTable.GetString(322))
            assemblyBlockList.Add(StringTable.GetString(364))
            assemblyBlockList.Add(CStr(GetResourceString(404)))
            assemblyBlockList.Add(StringTable.GetString(430))
            assemblyBlockList.Add(CStr(GetResourceString(456)))
            assemblyBlockList.Add(StringTable.GetString(502))

            Dim moduleBlockList As New List(Of String)
            moduleBlockList.Add(StringTable.GetString(540))

            Try
                ' Any exception from ConfigureDllDirectory becomes an error message and a False
                ' result, and its details are not shown to the user.
                ConfigureDllDirectory()
            Catch ex As Exception
                CloseSplash()
                Messages.ShowError(StringTable.GetString(688), StringTable.GetString(718), StringTable.GetString(996), Nothing)
                Return False
            End Try

            If Not LoadVersionInfo() Then
                CloseSplash()
                Messages.ShowError(StringTable.GetString(688), StringTable.GetString(1054), StringTable.GetString(996), Nothing)
                Return False
            End If

            ' These broker values are set before the settings file is read below, because that
            ' read takes its folder, file name and extension from these broker properties.
            CoreCommon.Broker.ApplicationSettingsDeveloper = _companyName
            CoreCommon.Broker.ApplicationSettingsProductName = _editionName
            CoreCommon.Broker.ApplicationSettingsProductVersion = _productCode
            CoreCommon.Broker.ApplicationSettingsFileName = StringTable.GetString(1330)
            CoreCommon.Broker.ApplicationSettingsFileExtension = StringTable.GetString(1342)

            DesktopCommon.Override.SupportUrl = _supportUrl
            DesktopCommon.Override.TutorialVideosUrl = _tutorialVideosUrl
            DesktopCommon.Override.SupportEmail = _supportEmail

            ' The result is kept until the user template folder is chosen, where a migration
            ' switches a folder stored under the previous version to the current one.
            Dim settingsMigrated As Boolean = MigrateSettings()

            XmlFileSerializer.Read(CoreCommon.Broker.ApplicationSettingsPath(True, Nothing), CoreCommon.Broker.ApplicationSettingsFileName, CoreCommon.Broker.ApplicationSettingsFileExtension)
            ' AppSettings is bound only after the read, and every later settings lookup in this
            ' method goes through it.
            AppSettings = CoreApplication.Settings

            ' Each subfolder of the import folder is imported in the order
            ' Directory.GetDirectories returns it; if the folder does not exist nothing is
            ' imported.
            Dim settingsImportFolder As String = CStr(FormatStringWithOneArg(StringTable.GetString(1358), MyServices.Application.Info.DirectoryPath))
            If Directory.Exists(settingsImportFolder) Then
                For Each folder As String In Directory.GetDirectories(settingsImportFolder)
                    ImportSettingsFromFolder(folder)
                Next
            End If

            ' Read with a fallback value for when the key is missing.
            _defaultLanguage = AppSettings.GetStringValue(StringTable.GetString(1396), StringTable.GetString(1412)).Value
            ' An unknown culture name makes the CultureInfo constructor throw; the empty Catch
            ' keeps the current UI culture, and DefaultCultureName then records whichever culture
            ' is really active.
            Try
                SetThreadUICulture(Thread.CurrentThread, New CultureInfo(_defaultLanguage))
            Catch ex As Exception
            End Try
            DefaultCultureName = Thread.CurrentThread.CurrentUICulture.Name

            ' The splash appears only after settings and culture are in place, yet the earlier
            ' failure paths still call CloseSplash.
            ShowSplash()

            Dim logToFile As Boolean = False
            _appDataPath = String.Empty
            Dim logModuleConfigurations As Boolean
            Dim ignoreInvalidReferences As Boolean

            ' Holding Ctrl and Shift together at start-up opens the options dialog; otherwise the
            ' two flags below stay False and nothing is logged to a file.
            If MyServices.Computer.Keyboard.CtrlKeyDown And GetSharedObject().Keyboard.ShiftKeyDown Then
                Dim startupOptionForm As New frmStartupOptions()
                startupOptionForm.ShowDialog()
                ' File logging is switched on only when the dialog returns a non-empty log path,
                ' and that path also becomes _appDataPath.
                If Not String.IsNullOrEmpty(startupOptionForm.GetLogFilePath()) Then
                    _appDataPath = startupOptionForm.GetLogFilePath()
                    logToFile = True
                End If
                logModuleConfigurations = startupOptionForm.GetLogModuleConfigurationsChecked()
                ignoreInvalidReferences = startupOptionForm.GetIgnoreInvalidReferencesChecked()
                startupOptionForm.Dispose()
                startupOptionForm = Nothing
            End If

            If logToFile Then
                CoreApplication.Progress.LogProgress = True
                CoreApplication.ReportToFile(_appDataPath)
            Else
                CoreApplication.Progress.LogProgress = False
            End If

            ' Writes one report group with the application name, the version text, the OS version
            ' and the physical memory, so every log starts with this context.
            CoreApplication.StartReportGroup(StringTable.GetString(1426))
            CoreApplication.ReportInformation(String.Format(StringTable.GetString(1476), AppName))
            CoreApplication.ReportInformation(String.Format(StringTable.GetString(1540), _lastProjectPath))
            CoreApplication.ReportInformation(String.Format(StringTable.GetString(1594), FrameFactory.OsVersion))
            CoreApplication.ReportInformation(CStr(FormatStringWithOneArg(StringTable.GetString(1642), CoreApplication.MemoryToString(CLng(GetTotalPhysicalMemory(MyServices.Computer.Info))))))
            CoreApplication.EndReportGroup()

            ' No message is shown here when the licence check fails; the method just closes the
            ' splash and returns False.
            If Not ValidateLicense() Then
                CloseSplash()
                Return False
            End If

            imageEntry = Nothing

            Dim assemblyAllowList As List(Of String)
            Dim moduleAllowList As List(Of String)

            ' Three modes: when borrowing is allowed the application images are scanned and single
            ' add-on mode is set; in Ultra mode the image folder is scanned and only its picture
            ' is used; otherwise both allow lists are Nothing. The two scan modes take their allow
            ' lists from the scanned entry.
            If _isBorrowAllowed Then
                If Not ScanRunner.ScanApplicationImages(imageEntry) Then
                    ShowErrorMessage(StringTable.GetString(688), StringTable.GetString(1690), StringTable.GetString(996), Nothing)
                    CloseSplash()
                    Return False
                End If
                DesktopCommon.Settings.IsSingleAddon = True
                DesktopCommon.Settings.SingleAddonImage = imageEntry.Picture
                assemblyAllowList = imageEntry.GetItems()
                moduleAllowList = imageEntry.GetNames()
            ElseIf DesktopCommon.Broker.IsUltra Then
                If Not ScanRunner.ScanImageFolder(imageEntry) Then
                    Messages.ShowError(StringTable.GetString(688), StringTable.GetString(1794), StringTable.GetString(996), Nothing)
                    CloseSplash()
                    Return False
                End If
                DesktopCommon.Settings.SingleAddonImage = imageEntry.Picture
                assemblyAllowList = imageEntry.GetItems()
                moduleAllowList = imageEntry.GetNames()
            Else
                assemblyAllowList = Nothing
                moduleAllowList = Nothing
            End If

            ' With an Ultra licence each of the four folder and name fields is replaced only when
            ' it still equals one specific value, and any other value is kept. This runs before
            ' the frame is built because those fields are passed to GetDockFrame.
            If DesktopCommon.Broker.IsUltraLicense Then
                If _cubeFolder = StringTable.GetString(1916) Then
                    _cubeFolder = StringTable.GetString(2096)
                End If
                If _companyName2 = StringTable.GetString(2292) Then
                    _companyName2 = StringTable.GetString(2424)
                End If
                If _exportFolder = StringTable.GetString(2580) Then
                    _exportFolder = StringTable.GetString(2712)
                End If
                If _importFolder = CStr(GetResourceString(2868)) Then
                    _importFolder = StringTable.GetString(3000)
                End If
            End If

            Dim mainFrameFactory As New FrameFactory()
            ' The second argument to GetDockFrame is _companyName2 with the ribbon tab,
            ' _exportFolder with a primary licence, and _importFolder otherwise; only the
            ' primary-licence branch uses AttachDockFrame instead of SetMainFrame.
            If UseRibbonTab Then
                SetMainFrame(mainFrameFactory.GetDockFrame(865637, _companyName2, String.Empty, assemblyBlockList, moduleBlockList, assemblyAllowList, moduleAllowList))
            ElseIf _hasPrimaryLicense Then
                AttachDockFrame(Me, mainFrameFactory.GetDockFrame(865637, _exportFolder, String.Empty, assemblyBlockList, moduleBlockList, assemblyAllowList, moduleAllowList))
            Else
                SetMainFrame(mainFrameFactory.GetDockFrame(865637, _importFolder, String.Empty, assemblyBlockList, moduleBlockList, assemblyAllowList, moduleAllowList))
            End If

            ' A Nothing frame means the factory failed, and its ErrorMessage text is shown to the
            ' user.
            If GetMainFrame() Is Nothing Then
                CloseSplash()
                Messages.ShowError(StringTable.GetString(3936), mainFrameFactory.ErrorMessage, AppName, Nothing)
                Return False
            End If

            Dim applicationFolder As String = MyServices.Application.Info.DirectoryPath
            ' The help path is the application folder joined directly to a fixed string; it is
            ' cleared when no file exists there, so an empty HelpUrl means no local help is
            ' available.
            HelpUrl = applicationFolder & StringTable.GetString(4012)
            If Not File.Exists(HelpUrl) Then
                HelpUrl = String.Empty
            End If

            InitializeBuiltInFunctions(Me, GetMainFrameOf(Me).BuiltInFunctions)

            Dim imageCustomizer As ImageCustomizer = GetImageCustomizer(GetMainFrame().CubePlayer)
            ' The default colour applies unless _overrideColorText holds text that parses as an ARGB value;
            ' blank or unparsable text keeps the default.
            imageCustomizer.SetOverridableColor(Color.FromArgb(61, 169, 54))
            Dim overrideColor As Color
            If Not String.IsNullOrWhiteSpace(_overrideColorText) AndAlso CoreApplication.TryGetArgbValue(_overrideColorText, overrideColor) Then
                SetImageOverrideColor(imageCustomizer, overrideColor)
            End If
            imageCustomizer = Nothing

            ' Publishes the module loader and the frame on the shared brokers so that code outside
            ' this class can reach them.
            CoreCommon.Broker.ModuleLoader = GetMainFrameOf(Me).ModuleLoader
            DesktopCommon.Broker.Frame = GetMainFrame()

            ' All settings from here to the point where this local is set to Nothing go into this
            ' one configuration object; setting it to Nothing only drops the local reference.
            Dim frameConfig As FrameConfiguration = GetMainFrame().Configuration

            frameConfig.ApplicationIcon = LocalizedResources.IconResource()
            frameConfig.ApplicationBitmap = _logoBitmap
            frameConfig.ApplicationVersionString = _lastProjectPath
            frameConfig.ApplicationCopyright = GetApplicationInfo(MyServices.Application).Copyright

            frameConfig.ApplicationEnvironmentInfo = _environmentInfo
            ' This True is overridden just below when the settings ask for a close at start-up.
            SetAskCubeSaveAtShutdown(frameConfig, True)
            CoreCommon.Settings.SetApplicationVersion(_lastProjectPath)
            frameConfig.SupressAboutDialogWarnings = True

            ' A start-up close turns the session into a batch run: the ribbon is hidden and no
            ' save prompt appears at shutdown.
            If CoreCommon.Settings.HasStartupClose Then
                SetHideRibbon(frameConfig.Ribbon, True)
                frameConfig.IsRunningBatchProcess = True
                frameConfig.AskCubeSaveAtShutdown = False
            End If

            ApplyLicenseConfiguration()

            ' A missing first-start setting counts as True; the value picks the IFC export and
            ' merge defaults and the extra setting written below.
            SetIsFirstStart(frameConfig, AppSettings.GetBooleanValue(StringTable.GetString(4064), True).Value)
            frameConfig.Ribbon.Override.HelpMenuImage = _iconImage
            DesktopCommon.Override.ApplicationImage = _logoBitmap
            DesktopCommon.Override.MagicButtonImage = _bannerImage
            DesktopCommon.Override.IntroductionImage = _helpBitmap

            frameConfig.SplitterBarWidth = 3
            frameConfig.StatusBar.ShowModelView = False
            frameConfig.StatusBar.ShowWorkspace = True

            ' _startupCanvasGuid is parsed with New Guid further down, so any value put here must be
            ' GUID text or startup throws a FormatException there.
            If _isBorrowAllowed Or DesktopCommon.Broker.IsUltra Then
                _startupCanvasGuid = StringTable.GetString(4090)
            End If

            Dim styling As ApplicationStylingConfiguration = frameConfig.ApplicationStyling
            styling.UseApplicationStyling = True
            ' The style library path is built from the application folder and _copyrightText
            ' through a format string.
            styling.StyleLibrary = String.Format(StringTable.GetString(4166), MyServices.Application.Info.DirectoryPath, _copyrightText)
            SetEnableRuntimeStyling(styling, True)

            frameConfig.TrackMemory = False

            ' Both reference flags are set only when the options dialog asked to ignore invalid
            ' references; otherwise the frame keeps its own values.
            If ignoreInvalidReferences Then
                frameConfig.DropInvalidReferencesInCubeStream = True
                frameConfig.ValidateReferencesInCubeStream = True
            End If

            frameConfig.Log.ModuleConfigurations = logModuleConfigurations

            ImportImagesFromDirectory()

            ' Reference geometry is stored in files, and cubes opened by default pass through the
            ' upgrade layers from IFC2x3 to IFC4.
            frameConfig.ReferenceGeometryStorageType = GeometryStorageType.File
            frameConfig.DefaultCubeOpenLayer = New CubeLayerUpgradeIfc2x3ToIfc4()
            frameConfig.DefaultCubeOpenModelLayer = New CubeLayerUpgradeIfc2x3ModelToIfc4()

            ' New Guid throws FormatException if the string is not GUID text, which would abort
            ' start-up with an exception instead of a False result.
            Dim dravaRexequence As New DravaRexequence(New Guid(StringTable.GetString(4192)))
            dravaRexequence.CubifierGuid = New Guid(CStr(GetResourceString(4268)))
            dravaRexequence.Name = LocalizedResources.StringResource08()
            dravaRexequence.MruName = CStr(GetResourceString(4344))
            SetExchangeDescription(dravaRexequence, LocalizedResources.StringResource07())
            dravaRexequence.Tooltip = LocalizedResources.StringResource09()
            dravaRexequence.Image = LocalizedResources.BitmapResource01()

            ' Configuration entries are added in this order, either as a key and value pair, a
            ' single key, or through AddModule.
            With dravaRexequence
                .CubifierConfiguration.Add(StringTable.GetString(4354), CStr(GetResourceString(4368)))
                AddModule(.CubifierConfiguration, StringTable.GetString(4380))
                AddModule(.CubifierConfiguration, GetResourceString(4406))
                .CubifierConfiguration.Add(StringTable.GetString(4446), StringTable.GetString(4476))
                .CubifierConfiguration.Add(StringTable.GetString(4512))
                .CubifierConfiguration.Add(StringTable.GetString(4532))
                AddModule(.CubifierConfiguration, StringTable.GetString(4558))
                .CubifierConfiguration.Add(StringTable.GetString(4592))
                .CubifierConfiguration.Add(StringTable.GetString(4646), StringTable.GetString(4698))
                .CubifierConfiguration.Add(CStr(GetResourceString(4708)))
                AddModule(.CubifierConfiguration, StringTable.GetString(4748))
            End With

            CollectSequenceGuids(dravaRexequence, True)

            ' With no saved GUID this sequence is added as the default. Otherwise it is the
            ' default only if the saved text equals SequenceGuid.ToString(), which yields
            ' lowercase hyphenated text, so a saved value written in uppercase, such as "A1B2…",
            ' would not match and the sequence would be added as non-default.
            Dim defaultCubifierGuid As String = AppSettings.GetStringValue(StringTable.GetString(4786), String.Empty).Value
            If String.IsNullOrEmpty(defaultCubifierGuid) Then
                GetDravaRexequences(frameConfig).Add(dravaRexequence, True)
            Else
                frameConfig.DravaRexequences.Add(dravaRexequence, defaultCubifierGuid = dravaRexequence.SequenceGuid.ToString())
            End If

            ' The first decubifier sequence is added as the default and the second one, built
            ' below with the same DecubifierGuid, is added as non-default.
            Dim dedravaRexequence As New DedravaRexequence(New Guid(StringTable.GetString(4836)))
            dedravaRexequence.DecubifierGuid = New Guid(StringTable.GetString(4912))

            With dedravaRexequence
                GetDecubifierConfiguration(dedravaRexequence).Add(StringTable.GetString(4354), StringTable.GetString(4988))
                .DecubifierConfiguration.Add(StringTable.GetString(5010))
                .DecubifierConfiguration.Add(StringTable.GetString(5058), StringTable.GetString(5080))
                .DecubifierConfiguration.Add(StringTable.GetString(5096), String.Format(CStr(GetResourceString(5122)), CoreCommon.Settings.ApplicatioNameWithVersionAndLicense))
                AddModule(.DecubifierConfiguration, StringTable.GetString(5156))
                .MruName = StringTable.GetString(4344)
            End With

            frameConfig.DedravaRexequences.Add(dedravaRexequence, True)

            ' The variable is reused only after the first sequence has been handed to Add.
            dedravaRexequence = New DedravaRexequence(New Guid(StringTable.GetString(5190)))
            dedravaRexequence.DecubifierGuid = New Guid(StringTable.GetString(4912))

            With dedravaRexequence
                .DecubifierConfiguration.Add(StringTable.GetString(4354), StringTable.GetString(4988))
                .DecubifierConfiguration.Add(StringTable.GetString(5010))
                .DecubifierConfiguration.Add(StringTable.GetString(5266))
                AddModuleWithValue(.DecubifierConfiguration, GetResourceString(5058), StringTable.GetString(5080))
                .DecubifierConfiguration.Add(StringTable.GetString(5096), String.Format(CStr(GetResourceString(5122)), GetApplicationNameWithVersion()))
                .DecubifierConfiguration.Add(StringTable.GetString(5156))
                .MruName = CStr(GetResourceString(4344))
            End With

            frameConfig.DedravaRexequences.Add(dedravaRexequence, False)

            ' A scanned image entry supplies the default model view from its Hash, which must be
            ' GUID text; without an entry a fixed GUID string is used.
            If imageEntry IsNot Nothing Then
                frameConfig.DefaultModelViewGuid = New Guid(imageEntry.Hash)
            Else
                SetDefaultModelViewGuid(frameConfig, New Guid(StringTable.GetString(5274)))
            End If

            ' _startupCanvasGuid is parsed here, after the licence modes above may have replaced
            ' it.
            SetStartupCanvasGuid(frameConfig, New Guid(_startupCanvasGuid))
            ConfigureRibbon(frameConfig.Ribbon, imageEntry IsNot Nothing)

            ' On first start the export defaults are seeded; on later starts they are read back
            ' from a settings path built by String.Format. In both branches items are added onto
            ' whatever IncludedIfcExportOptions already holds.
            If frameConfig.IsFirstStart Then
                CoreCommon.Settings.IncludedIfcExportOptions.Add(StringTable.GetString(5350))
                CoreCommon.Settings.IfcFileMark = Nothing
                CoreCommon.Settings.ShowSettingsAtIfcExport = True
            Else
                For Each exportOption As String In AppSettings.GetStringListValue(String.Format(StringTable.GetString(5356), StringTable.GetString(4344), GetResourceString(5374)), StringTable.GetString(5390), New List(Of String)).Value
                    CoreCommon.Settings.IncludedIfcExportOptions.Add(exportOption)
                Next
                CoreCommon.Settings.ShowSettingsAtIfcExport = AppSettings.GetBooleanValue(String.Format(StringTable.GetString(5356), StringTable.GetString(4344), StringTable.GetString(5374)), StringTable.GetString(5424), False).Value
                CoreCommon.Settings.IfcFileMark = AppSettings.GetStringValue(String.Format(StringTable.GetString(5356), StringTable.GetString(4344), StringTable.GetString(5374)), StringTable.GetString(5452), StringTable.GetString(5080)).Value
            End If

            ' Merge options follow the same pattern, with three seeded defaults on first start and
            ' the stored list and flag on later starts.
            If frameConfig.IsFirstStart Then
                CoreCommon.Settings.IncludedIfcMergeOptions.Add(StringTable.GetString(5472))
                CoreCommon.Settings.IncludedIfcMergeOptions.Add(StringTable.GetString(5478))
                CoreCommon.Settings.IncludedIfcMergeOptions.Add(StringTable.GetString(5484))
                CoreCommon.Settings.ShowSettingsAtIfcMerge = True
            Else
                For Each mergeOption As String In AppSettings.GetStringListValue(CStr(FormatStringWithTwoArgs(GetResourceString(5356), StringTable.GetString(4344), StringTable.GetString(5490))), StringTable.GetString(5390), New List(Of String)).Value
                    CoreCommon.Settings.IncludedIfcMergeOptions.Add(mergeOption)
                Next
                CoreCommon.Settings.ShowSettingsAtIfcMerge = AppSettings.GetBooleanValue(CStr(FormatStringWithTwoArgs(StringTable.GetString(5356), StringTable.GetString(4344), StringTable.GetString(5490))), StringTable.GetString(5424), False).Value
            End If

            If frameConfig.IsFirstStart Then
                CoreApplication.Settings.SetOrAddValue(StringTable.GetString(5504), StringTable.GetString(5540))
            End If

            ' Model view order and hidden model views are read from two list keys under the same
            ' node and appended in stored order.
            For Each modelView As String In AppSettings.GetStringListValue(StringTable.GetString(5556), StringTable.GetString(5574), New List(Of String)).Value
                DesktopCommon.Settings.ModelViewOrder.Add(modelView)
            Next

            For Each hiddenModelView As String In AppSettings.GetStringListValue(StringTable.GetString(5556), StringTable.GetString(5600), New List(Of String)).Value
                DesktopCommon.Settings.HiddenModelViews.Add(hiddenModelView)
            Next

            Dim newsNode As SettingsNode = Nothing
            ' LatestNewsId falls back to 0 when the key is missing.
            DesktopCommon.Settings.LatestNewsId = AppSettings.GetIntegerValue(StringTable.GetString(5630), StringTable.GetString(5642), 0).Value

            ' News is loaded only when the news node exists. Each child key must parse as an
            ' Integer, or CInt throws. A missing date yields String.Empty, and ParseExact throws
            ' FormatException on it, as it does on any text not matching the exact format.
            If AppSettings.TryGetNode(String.Format(StringTable.GetString(5356), StringTable.GetString(5630), StringTable.GetString(5670)), newsNode) Then
                For Each newsItemNode As SettingsNode In newsNode.Nodes
                    Dim newsId As Integer = CInt(newsItemNode.Key)
                    Dim newsTitle As String = newsItemNode.GetStringValue(StringTable.GetString(5692), String.Empty).Value
                    Dim newsUrl As String = newsItemNode.GetStringValue(StringTable.GetString(5710), String.Empty).Value
                    Dim urgencyText As String = newsItemNode.GetStringValue(StringTable.GetString(5722), StringTable.GetString(5740)).Value
                    Dim dateText As String = newsItemNode.GetStringValue(CStr(GetResourceString(5752)), String.Empty).Value
                    Dim urgency As DesktopCommon.NewsItemUrgency

                    ' Only two exact texts map to High and Critical; any other text, including the
                    ' default, gives Normal.
                    If urgencyText = StringTable.GetString(5770) Then
                        urgency = DesktopCommon.NewsItemUrgency.High
                    ElseIf urgencyText = CStr(GetResourceString(5788)) Then
                        urgency = DesktopCommon.NewsItemUrgency.Critical
                    Else
                        urgency = DesktopCommon.NewsItemUrgency.Normal
                    End If

                    Dim newsDate As DateTime = DateTime.ParseExact(dateText, StringTable.GetString(5808), CultureInfo.InvariantCulture, DateTimeStyles.None)
                    AddNewsItem(New DesktopCommon.NewsItem(newsId, newsTitle, newsUrl, newsDate, urgency))
                Next
                ' Sorting runs once, after every item has been added.
                DesktopCommon.Settings.SortNews()
            End If

            ApplyUserUnits()

            frameConfig = Nothing

            DispatchStartupItems()

            ' The per-user data folder is built from LocalApplicationData plus the company,
            ' edition and product code values.
            Dim appDataFolder As String = String.Format(StringTable.GetString(5832), Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _companyName, _editionName, _productCode)
            CoreApplication.ReportInformation(String.Format(CStr(GetResourceString(5866)), appDataFolder))

            Dim userTemplateFolder As String = CStr(FormatStringWithOneArg(StringTable.GetString(5912), appDataFolder))
            Dim builtInTemplateFolder As String = String.Format(CStr(GetResourceString(5952)), MyServices.Application.Info.DirectoryPath)

            ' Built-in templates are loaded first, then the default template key is set, then each
            ' add-on subfolder is loaded, and the user folder is loaded last.
            TemplateEngine.AddonTemplateRootFolder = String.Format(StringTable.GetString(5982), MyServices.Application.Info.DirectoryPath)
            TemplateEngine.BuiltInTemplateFolder = builtInTemplateFolder
            TemplateEngine.TemplateTemplateFile = String.Format(CStr(GetResourceString(6026)), builtInTemplateFolder)
            TemplateEngine.AddTemplateFilesFromFolder(TemplateEngine.BuiltInTemplateFolder)

            SetDefaultTemplateKey(AppSettings.GetStringValue(StringTable.GetString(5556), StringTable.GetString(6084), String.Empty).Value)

            If Directory.Exists(CStr(GetAddonTemplateRootFolder())) Then
                For Each addonTemplateFolder As String In Directory.GetDirectories(TemplateEngine.AddonTemplateRootFolder)
                    TemplateEngine.AddTemplateFilesFromFolder(addonTemplateFolder)
                Next
            End If

            ' An empty setting selects the default folder under the data folder and creates it if
            ' missing. After a migration, a stored folder that matches the previous version's
            ' settings folder, compared case-insensitively, is redirected to the current version's
            ' folder: with product version "7" the stored path is compared with the path for "6".
            ' A product version that is not an integer leaves UserTemplateFolder as it was.
            Dim configuredTemplateFolder As String = AppSettings.GetStringValue(CStr(GetResourceString(6114)), String.Empty).Value

            If String.IsNullOrEmpty(configuredTemplateFolder) Then
                If Not Directory.Exists(userTemplateFolder) Then
                    Directory.CreateDirectory(userTemplateFolder)
                End If
                TemplateEngine.UserTemplateFolder = userTemplateFolder
            ElseIf settingsMigrated Then
                Dim versionNumber As Integer
                If Integer.TryParse(CoreCommon.Broker.ApplicationSettingsProductVersion, versionNumber) Then
                    Dim currentSettingsFolder As String = CoreCommon.Broker.ApplicationSettingsPath(False, versionNumber.ToString()) & StringTable.GetString(6154)
                    Dim previousSettingsFolder As String = CoreCommon.Broker.ApplicationSettingsPath(False, (versionNumber - 1).ToString()) & CStr(GetResourceString(6154))
                    If configuredTemplateFolder.Equals(previousSettingsFolder, StringComparison.OrdinalIgnoreCase) Then
                        TemplateEngine.UserTemplateFolder = currentSettingsFolder
                    Else
                        TemplateEngine.UserTemplateFolder = configuredTemplateFolder
                    End If
                End If
            Else
                TemplateEngine.UserTemplateFolder = configuredTemplateFolder
            End If

            ' Reports and loads whichever folder UserTemplateFolder holds at this point.
            CoreApplication.ReportInformation(String.Format(StringTable.GetString(6188), TemplateEngine.UserTemplateFolder))
            TemplateEngine.AddTemplateFilesFromFolder(TemplateEngine.UserTemplateFolder)

            ApplyStartupWindowState()

            SetSelectAddonsAtStartup(AppSettings.GetBooleanValue(StringTable.GetString(5556), StringTable.GetString(6246), False).Value)

            ' The trace group and the collector end only after every start-up step, so the counts
            ' below cover the whole method.
            traceGroup.End()
            traceCollector.Stop()

            _eventLogItems = New List(Of SimplebimCore.EventLogItemEventArgs)(traceCollector)

            ' The menu button image shows the worst event level: errors before warnings before
            ' infos. With no events the image is left unchanged.
            If traceCollector.Errors > 0 Then
                ApplicationMenuButton.Image = LocalizedResources.BitmapResource07()
            ElseIf traceCollector.Warnings > 0 Then
                ApplicationMenuButton.Image = LocalizedResources.BitmapResource12()
            ElseIf traceCollector.Infos > 0 Then
                SetRibbonButtonImage(ApplicationMenuButton, LocalizedResources.BitmapResource09())
            End If

            ' Reached only after every step above has completed without an early return.
            Return True

        End Function
    End Class
End Namespace
