Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Editor.Desktop.Common

Namespace Launcher
    Partial Friend Class DesktopApplication
        Inherits WindowsFormsApplicationBase

        ''' <summary>
        ''' The JIT never inlines methods marked NoInlining, so each helper stays its own stack
        ''' frame. Every helper casts its Object arguments with DirectCast, so a wrong type throws
        ''' InvalidCastException at the cast rather than inside the library call.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetLanguageCode(e As Object) As Object
            ' Returns the two-letter language part only, e.g. "en" for en-US, so different regions
            ' of one language give the same code.
            Return DirectCast(e, CultureInfo).TwoLetterISOLanguageName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetCultureName(e As Object) As Object
            ' Returns the full culture name, e.g. "en-US", unlike GetLanguageCode.
            Return DirectCast(e, CultureInfo).Name
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub AddRibbonMenuItem(e As Object, o As Object)
            DirectCast(e, RibbonMenuItemCollection).Add(DirectCast(o, RibbonMenuItem))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function AddBuiltInRibbonTool(e As Object, o As BuiltInRibbonTool, s As Object) As Object
            Return DirectCast(e, RibbonConfiguration).AddBuiltInTool(o, DirectCast(s, RibbonToolCollection))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetToolTipText(e As Object, o As Object)
            DirectCast(e, RibbonToolBase).ToolTipText = DirectCast(o, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetMenuItems(e As Object) As Object
            Return DirectCast(e, RibbonButton).MenuItems
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModuleLoader(e As Object) As Object
            Return DirectCast(e, DockFrame).ModuleLoader
        End Function

        ''' <summary>
        ''' Returns False once the enumerator has moved past the last element. The enumerator must
        ''' be positioned with this call before its current item is read.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function MoveNextEntry(e As Object) As Boolean
            Return DirectCast(e, IEnumerator).MoveNext()
        End Function

        ''' <summary>
        ''' When s is True the comparison is text-based and culture-aware, ignoring case; when False
        ''' it is binary. The result is negative, zero or positive.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function CompareStrings(e As Object, o As Object, s As Boolean) As Integer
            Return Microsoft.VisualBasic.CompilerServices.Operators.CompareString(DirectCast(e, String), DirectCast(o, String), s)
        End Function

        ''' <summary>
        ''' A Nothing string passes DirectCast but then throws NullReferenceException here.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetLength(e As Object) As Integer
            Return DirectCast(e, String).Length
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetServiceUser() As Object
            Return App.Localization.LocalizedResources.ServiceUserString()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetSupportEmail() As Object
            Return Belritro.Simplebim.Editor.Desktop.Common.Override.SupportEmail
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModuleConfiguration(e As Object) As Object
            Return DirectCast(e, IWithModuleConfiguration).Configuration
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ModuleConfigurationContains(e As Object, o As Object) As Boolean
            Return DirectCast(e, Belritro.Simplebim.Developer.Core.ModuleConfiguration).Contains(DirectCast(o, String))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetTemplateFileName(e As Object) As Object
            Return DirectCast(e, TemplateInfo).FileName
        End Function

        ''' <summary>
        ''' String.StartsWith(String) compares using the current culture, so the result can change
        ''' with the thread culture. A Nothing prefix throws ArgumentNullException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function StringStartsWith(e As Object, o As Object) As Boolean
            Return DirectCast(e, String).StartsWith(DirectCast(o, String))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub CopyModuleConfiguration(e As Object, o As Object)
            DirectCast(e, Belritro.Simplebim.Developer.Core.ModuleConfiguration).Copy(DirectCast(o, Belritro.Simplebim.Developer.Core.ModuleConfiguration))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ValidateLicense(e As Object) As Object
            Return DirectCast(e, ILicenseValidator).Validate()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFrameConfiguration(e As Object) As Object
            Return DirectCast(e, DockFrame).Configuration
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetNetworkLicenseBorrowed(e As Object, o As Boolean)
            DirectCast(e, LicenseConfiguration).NetworkLicenseIsBorrowed = o
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetServiceInfo() As Object
            Return App.Localization.LocalizedResources.StringResource42()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ReportApplicationError(e As Object, o As Object)
            ' Both arguments are cast before the call, so a value that is not an Exception fails
            ' here and nothing is reported.
            Belritro.Simplebim.Developer.Core.Application.ReportError(DirectCast(e, String), DirectCast(o, Exception))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function CheckActivation(e As Object) As Boolean
            Return DirectCast(e, App.Runtime.Flags.FeatureFlags).GetFlagD()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetAdditionalLicenseInfo(e As Object) As Object
            Return DirectCast(e, ILicenseValidator).AdditionalLicenseInfo
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetLicenseInfo(e As Object) As Object
            Return DirectCast(e, FrameConfiguration).LicenseInfo
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetAdditionalLicenseInfo(e As Object, o As Object)
            DirectCast(e, LicenseConfiguration).AdditionalLicenseInfo = DirectCast(o, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetLicenseType(e As Object, o As Object)
            DirectCast(e, LicenseConfiguration).LicenseType = DirectCast(o, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetShowBorrowLicenseCheckbox(e As Object, o As Boolean)
            DirectCast(e, LicenseConfiguration).ShowBorrowLicenseCheckbox = o
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetCurrentTime() As DateTime
            ' Now is local time, not UTC, so values shift with the machine's time zone and
            ' daylight saving.
            Return Now
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetProcessName(e As Object) As Object
            ' ProcessName has no file extension. Reading it throws InvalidOperationException if
            ' the process has already exited.
            Return DirectCast(e, Process).ProcessName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFullName(e As Object) As Object
            ' FileSystemInfo covers both files and directories, so either kind gives its absolute
            ' path here.
            Return DirectCast(e, FileSystemInfo).FullName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ComputeMd5Hash(e As Object, o As Boolean) As Object
            Return Belritro.Simplebim.Editor.Core.Common.Tools.GetMD5(DirectCast(e, String), o)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetProductVersion(e As Object)
            Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsProductVersion = DirectCast(e, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetShutdownStyle(e As Object, o As ShutdownMode)
            ' The ShutdownMode decides whether the application ends when the main form closes or
            ' only after all forms close.
            DirectCast(e, DesktopApplication).ShutdownStyle = o
        End Sub

        Public Delegate Sub SplashConfigureHandler(image As Image, width As Integer, height As Integer)
    End Class
End Namespace

Namespace ComputerSetup
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.CodeDom.Compiler.GeneratedCode("MyTemplate", "11.0.0.0")>
    Friend Class AppComputer
        Inherits Microsoft.VisualBasic.Devices.Computer

        <MethodImpl(MethodImplOptions.NoInlining)>
        <System.Diagnostics.DebuggerHidden()>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Sub New()
            MyBase.New()
            App.Startup.StartupHooks.RunNoOp()
        End Sub

        ''' <summary>
        ''' Always True, whatever the machine.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsAvailable() As Boolean
            Return True
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsRestricted() As Boolean
            ' Always False, whatever the machine.
            Return False
        End Function
    End Class
End Namespace
