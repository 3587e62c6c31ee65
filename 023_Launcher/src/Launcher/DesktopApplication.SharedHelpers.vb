' Each shared helper on the launcher's desktop application takes its arguments typed as Object,
' casts them with DirectCast to a concrete ribbon, frame, license, configuration, culture or
' file-system type, and forwards a single property read, property write or method call. Every
' helper carries NoInlining, so it stays a separate call frame instead of being merged into its
' caller. A value of the wrong type raises InvalidCastException inside the helper, and DirectCast
' performs no conversion. Nothing passes the cast, but most helpers then fail with
' NullReferenceException when they access the member. The helpers keep no state of their own and
' need no order of calls among themselves; a second class derives from the Visual Basic Computer
' object and runs a startup hook when it is constructed.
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

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetLanguageCode(culture As Object) As Object
            ' Gives only the language part of the culture, so a culture named "en-US" yields "en".
            ' The string is returned boxed as Object.
            Return DirectCast(culture, CultureInfo).TwoLetterISOLanguageName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetCultureName(culture As Object) As Object
            ' Unlike GetLanguageCode, this keeps the region, so "en-US" stays "en-US".
            Return DirectCast(culture, CultureInfo).Name
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub AddRibbonMenuItem(items As Object, item As Object)
            ' The item must be a RibbonMenuItem, not just any ribbon tool, or the cast throws
            ' before anything is added.
            DirectCast(items, RibbonMenuItemCollection).Add(DirectCast(item, RibbonMenuItem))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function AddBuiltInRibbonTool(configuration As Object, tool As BuiltInRibbonTool, tools As Object) As Object
            ' Whatever AddBuiltInTool returns is passed back unchanged as Object, so the caller
            ' must cast it again before using it.
            Return DirectCast(configuration, RibbonConfiguration).AddBuiltInTool(tool, DirectCast(tools, RibbonToolCollection))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetToolTipText(tool As Object, text As Object)
            DirectCast(tool, RibbonToolBase).ToolTipText = DirectCast(text, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetMenuItems(button As Object) As Object
            Return DirectCast(button, RibbonButton).MenuItems
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModuleLoader(frame As Object) As Object
            Return DirectCast(frame, DockFrame).ModuleLoader
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function MoveNextEntry(enumerator As Object) As Boolean
            ' This uses the non-generic IEnumerator, so any generic enumerator also works here. It
            ' returns False once the sequence is exhausted.
            Return DirectCast(enumerator, IEnumerator).MoveNext()
        End Function

        ''' <summary>
        ''' When textCompare is True the comparison is text-based and culture-aware, ignoring case; when False
        ''' it is binary. The result is negative, zero or positive.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function CompareStrings(left As Object, right As Object, textCompare As Boolean) As Integer
            ' Operators.CompareString treats Nothing as an empty string, so Nothing arguments do
            ' not throw here. For example, "abc" against "ABC" gives 0 with textCompare True, but
            ' a positive value with False, because binary order places 'a' (97) after 'A' (65).
            Return Microsoft.VisualBasic.CompilerServices.Operators.CompareString(DirectCast(left, String), DirectCast(right, String), textCompare)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetLength(text As Object) As Integer
            ' Unlike CompareStrings, a Nothing argument throws here.
            Return DirectCast(text, String).Length
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetServiceUser() As Object
            Return App.Localization.LocalizedResources.ServiceUserString()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetSupportEmail() As Object
            ' Reads the shared Override.SupportEmail on every call, so a later change to it is
            ' picked up.
            Return Belritro.Simplebim.Editor.Desktop.Common.Override.SupportEmail
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModuleConfiguration(configurable As Object) As Object
            Return DirectCast(configurable, IWithModuleConfiguration).Configuration
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ModuleConfigurationContains(configuration As Object, key As Object) As Boolean
            Return DirectCast(configuration, Belritro.Simplebim.Developer.Core.ModuleConfiguration).Contains(DirectCast(key, String))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetTemplateFileName(template As Object) As Object
            Return DirectCast(template, TemplateInfo).FileName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function StringStartsWith(text As Object, prefix As Object) As Boolean
            ' The single-argument String.StartsWith is case-sensitive and uses the current
            ' culture, so its result can differ from a binary prefix test.
            Return DirectCast(text, String).StartsWith(DirectCast(prefix, String))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub CopyModuleConfiguration(configuration As Object, target As Object)
            ' Both arguments must be ModuleConfiguration instances. Which of the two receives the
            ' values is defined by ModuleConfiguration.Copy, with the first argument as the
            ' instance and the second as the parameter.
            DirectCast(configuration, Belritro.Simplebim.Developer.Core.ModuleConfiguration).Copy(DirectCast(target, Belritro.Simplebim.Developer.Core.ModuleConfiguration))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ValidateLicense(e As Object) As Object
            ' The validator's result is boxed and returned without inspection; any exception from
            ' Validate reaches the caller.
            Return DirectCast(e, ILicenseValidator).Validate()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFrameConfiguration(frame As Object) As Object
            Return DirectCast(frame, DockFrame).Configuration
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetNetworkLicenseBorrowed(e As Object, o As Boolean)
            ' This and the other LicenseConfiguration setters below each write one property.
            ' Calling them in any order gives the same final state.
            DirectCast(e, LicenseConfiguration).NetworkLicenseIsBorrowed = o
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetServiceInfo() As Object
            Return App.Localization.LocalizedResources.StringResource42()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ReportApplicationError(message As Object, ex As Object)
            Belritro.Simplebim.Developer.Core.Application.ReportError(DirectCast(message, String), DirectCast(ex, Exception))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function CheckActivation(e As Object) As Boolean
            ' The Boolean returned by GetFlagD is passed through unchanged.
            Return DirectCast(e, App.Runtime.Flags.FeatureFlags).GetFlagD()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetAdditionalLicenseInfo(e As Object) As Object
            Return DirectCast(e, ILicenseValidator).AdditionalLicenseInfo
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetLicenseInfo(e As Object) As Object
            ' Here the argument must be a FrameConfiguration. A DockFrame passed directly would
            ' fail the cast.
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
            ' Now is local time, not UTC, so values taken across a daylight-saving change can
            ' jump.
            Return Now
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetProcessName(runningProcess As Object) As Object
            ' ProcessName has no path and no file extension, so comparisons against an executable
            ' file name must drop ".exe" first.
            Return DirectCast(runningProcess, Process).ProcessName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFullName(entry As Object) As Object
            ' FileSystemInfo covers both FileInfo and DirectoryInfo, so files and folders can be
            ' passed alike.
            Return DirectCast(entry, FileSystemInfo).FullName
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ComputeMd5Hash(e As Object, o As Boolean) As Object
            ' The Boolean is forwarded to GetMD5 unchanged.
            Return Belritro.Simplebim.Editor.Core.Common.Tools.GetMD5(DirectCast(e, String), o)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetProductVersion(version As Object)
            ' Writes a shared setting on Broker, which every later reader sees. The last call
            ' wins.
            Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsProductVersion = DirectCast(version, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetShutdownStyle(app As Object, style As ShutdownMode)
            ' ShutdownMode chooses whether the application ends when its main form closes or only
            ' after all forms close.
            DirectCast(app, DesktopApplication).ShutdownStyle = style
        End Sub

        ''' <summary>
        ''' Handlers receive the image along with explicit width and height values.
        ''' </summary>
        Public Delegate Sub SplashConfigureHandler(image As Image, width As Integer, height As Integer)
    End Class
End Namespace

Namespace ComputerSetup
    ''' <summary>
    ''' Derives from the Visual Basic Computer object, and the EditorBrowsable attribute hides it
    ''' from IntelliSense.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.CodeDom.Compiler.GeneratedCode("MyTemplate", "11.0.0.0")>
    Friend Class AppComputer
        Inherits Microsoft.VisualBasic.Devices.Computer

        <MethodImpl(MethodImplOptions.NoInlining)>
        <System.Diagnostics.DebuggerHidden()>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public Sub New()
            MyBase.New()
            ' The hook runs after the base Computer constructor has completed, once for each
            ' instance created.
            App.Startup.StartupHooks.RunNoOp()
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsAvailable() As Boolean
            ' The result is constant, so callers branching on it always take the available path.
            Return True
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsRestricted() As Boolean
            ' Also constant: callers never see a restricted state from this class.
            Return False
        End Function
    End Class
End Namespace
