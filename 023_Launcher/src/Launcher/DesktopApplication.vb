' Entry point and startup sequence of a Windows Forms application. Main sets the text rendering
' default and hands the arguments to the application's Run. The Startup handler starts a
' background worker, then turns the command line into startup script entries on Settings, either
' directly or by parsing an .ini script file. It then initializes, shows the main frame modally,
' saves settings and tears the frame down. The whole session runs inside this modal call, so the
' handler cancels startup and the base class never starts a main-form loop of its own.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Broker = Belritro.Simplebim.Editor.Desktop.Common.Broker
Imports Belritro.Simplebim.Editor.Core.Common

Namespace Launcher

    <EditorBrowsable(EditorBrowsableState.Never),
     Global.System.CodeDom.Compiler.GeneratedCode("MyTemplate", "11.0.0.0")>
    Partial Friend Class DesktopApplication
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        ''' <summary>
        ''' Main window of the session; shown modally by HandleStartup, then detached from Broker,
        ''' disposed and set to Nothing once it closes.
        ''' </summary>
        Private WithEvents _mainFrame As DockFrame
        Private WithEvents _builtInFunctions As BuiltInFunctions
        Private HelpUrl As String
        Private _appDataPath As String
        ''' <summary>
        ''' Path of the .ini startup script when one is passed as the first argument; otherwise
        ''' reset to an empty string at each startup.
        ''' </summary>
        Private _startupFile As String
        Private _licenseChecked As Boolean
        Private _licenseValidator As ILicenseValidator
        Private _hasPrimaryLicense As Boolean
        Private UseRibbonTab As Boolean
        Private _hasSecondaryLicense As Boolean
        Private _hasTertiaryLicense As Boolean
        Private _isDeveloperMode As Boolean
        Private _allowsLicenseSwitch As Boolean
        Private _isLicenseActive As Boolean
        Private _isBorrowAllowed As Boolean
        Private _isLicenseCheckEnabled As Boolean
        Private _isLicenseHeld As Boolean
        Private BuildNumber As Integer
        Private _borrowType As BorrowType
        Private _isNetworkLicenseBorrowed As Boolean
        Private _productName As String
        Private _userCompany As String
        Private _serverAddress As String
        Private _userPhone As String
        Private _activationKey As String
        Private _borrowNote As String
        Private _allowReleaseLicense As Boolean
        Private _currentLanguage As String
        Private _helpUrl As String
        Private ShowExtraTools As Boolean
        Private _isSettingsLoaded As Boolean
        Private _startupCanvasGuid As String
        Private _isRecentListEnabled As Boolean
        Private _cubeFolder As String
        Private _companyName2 As String
        Private _exportFolder As String
        Private _importFolder As String
        Private AppName As String
        Private _lastProjectPath As String
        Private _environmentInfo As String
        Private _logoBitmap As Bitmap
        Private _aboutImage As Bitmap
        Private _aboutBitmap As Bitmap
        Private _iconImage As Bitmap
        Private _bannerImage As Bitmap
        Private _helpBitmap As Bitmap
        Private _splashWidth As Integer
        Private _splashHeight As Integer
        Private _copyrightText As String
        Private _copyrightText2 As String
        Private _companyName As String
        Private _editionName As String
        Private _detailText As String
        Private _borrowedUntil As String
        Private _noteText As String
        Private TitleTemplate As String
        Private DescriptionTemplate As String
        Private _supportUrl As String
        Private _tutorialVideosUrl As String
        Private _supportEmail As String
        Private _overrideColorText As String
        Private ApplicationMenuButton As RibbonButton
        Private _eventLogItems As List(Of Belritro.Simplebim.Developer.Core.EventLogItemEventArgs)
        Private _importCancelled As Boolean
        ''' <summary>
        ''' Created and started at the very beginning of HandleStartup, before argument parsing, so
        ''' its work overlaps with parsing and initialization.
        ''' </summary>
        Private WithEvents _libraryLoadWorker As BackgroundWorker
        Private AppSettings As Belritro.Simplebim.Developer.Core.Settings.ApplicationSettings
        Private DefaultCultureName As String
        Private _defaultLanguage As String

        ''' <summary>
        ''' Win32 call that changes the DLL search directory; because SetLastError is set,
        ''' Marshal.GetLastWin32Error returns the failure code when this returns False.
        ''' </summary>
        <DllImport("kernel32.dll", EntryPoint:="SetDllDirectory", SetLastError:=True)>
        Private Shared Function SetDllDirectory(ByVal lpPathName As String) As Boolean
        End Function

        <STAThread(), DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Advanced)>
        Friend Shared Sub Main(ByVal Args As String())
            ' Must run before any window is created, or Windows Forms throws
            ' InvalidOperationException.
            Application.SetCompatibleTextRenderingDefault(UseCompatibleTextRendering)
            AppHost.MyServices.Application.Run(Args)
        End Sub

        Protected Shared ReadOnly Property UseCompatibleTextRendering() As Boolean
            Get
                ' False makes controls draw text through GDI-based TextRenderer rather than GDI+
                ' compatible rendering.
                Return False
            End Get
        End Property

        Private Sub HandleStartup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup

            _startupFile = String.Empty
            _libraryLoadWorker = New BackgroundWorker()
            _libraryLoadWorker.RunWorkerAsync()

            If e.CommandLine.Count > 0 Then
                ' Argument parsing runs only when the first argument is not the application title
                ' and names an existing file; a missing path is ignored without any message.
                If Not (e.CommandLine(0).Equals(Info.Title, StringComparison.OrdinalIgnoreCase) OrElse
                    Not File.Exists(e.CommandLine(0))) Then

                    Dim fi As New FileInfo(e.CommandLine(0))

                    ' Any other extension, such as ".ifc", is a file to open or import directly;
                    ' an .ini file is instead a script that describes the startup.
                    If Not fi.Extension.ToLowerInvariant() = ".ini" Then
                        Settings.HasStartupParameters = True

                        ' fájl listához hozzáadás.
                        If fi.Extension.ToLower() = ".scb" Then
                            Settings.AddToStartupScript(Settings.SCRIPT_KEY_OPEN, e.CommandLine(0))
                        Else
                            Settings.AddToStartupScript(Settings.SCRIPT_KEY_IMPORT, e.CommandLine(0))
                        End If

                        ' The extra arguments are positional: control file, message id, then
                        ' header. Each one is used only if the earlier ones were accepted, so a
                        ' control file that does not exist also drops the id and header.
                        If e.CommandLine.Count > 1 Then
                            Dim strControl As String = e.CommandLine(1)
                            If IO.File.Exists(strControl) Then
                                Settings.AddToStartupScript("ControlFile", strControl)
                                If e.CommandLine.Count > 2 Then
                                    Settings.AddToStartupScript("MsgId", e.CommandLine(2))

                                    ' fejléc
                                    If e.CommandLine.Count > 3 Then
                                        ' Kept only if it begins with "Header" in any letter case,
                                        ' e.g. "header=x" passes while "x" is dropped.
                                        If e.CommandLine(3).StartsWith("Header", StringComparison.InvariantCultureIgnoreCase) Then
                                            Settings.AddToStartupScript("Header", e.CommandLine(3))

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Else
                        _startupFile = e.CommandLine(0)
                        Dim controlFile As String
                        ' A control file is passed only when there are exactly two arguments; with
                        ' three or more it is Nothing.
                        If e.CommandLine.Count = 2 Then
                            controlFile = e.CommandLine(1)
                        Else
                            controlFile = Nothing
                        End If
                        Settings.ParseStartupScriptFile(_startupFile, controlFile)
                    End If

                    ' Checked after either parsing path, so the splash screen closes before
                    ' initialization whenever Settings reports HasStartupClose.
                    If Settings.HasStartupClose Then
                        CloseSplash()
                    End If
                End If
            End If

            Try

                ' ShowDialog blocks until the main window closes, and settings are saved only
                ' after it returns, so an exception skips the save and goes to
                ' ReportUnhandledException.
                If InitializeApplication() Then
                    CloseOtherInstances()
                    _mainFrame.ShowDialog()
                    SaveApplicationSettings()
                End If

            Catch ex As Exception
                ReportUnhandledException(ex)
            End Try

            ' Runs whether initialization failed, succeeded or threw; the null check covers a
            ' frame that was never created.
            Broker.Frame = Nothing
            If _mainFrame IsNot Nothing Then
                _mainFrame.Dispose()
                _mainFrame = Nothing
            End If

            ' Cancelling Startup keeps WindowsFormsApplicationBase from running its own main-form
            ' loop, so the application ends once this handler returns.
            e.Cancel = True

        End Sub

    End Class

End Namespace
