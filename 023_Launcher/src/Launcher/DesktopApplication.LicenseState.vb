' Turns the results of a license validator into the main frame's license display and answers the
' frame's license release and borrow requests. GetLicenseValidator builds the validator once and
' caches it: it loads a type from the assembly at _copyrightText2, runs a random-string challenge
' against it, then initializes it with three encrypted strings. LoadLicenseState copies the
' validator's values and FeatureFlags into private fields. ApplyLicenseConfiguration later reads
' only those fields, so LoadLicenseState must run before it. Otherwise the configuration receives
' defaults or stale values.
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading
Imports App.Crypto.Core
Imports App.Runtime.Flags
Imports CryptoSetup
Imports PrimaryKeyProfiles
Imports SecondaryKeyProfiles
Imports ResourceArrays

Namespace Launcher
Partial Friend Class DesktopApplication

    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
#Region "变量"

#Region "证书信息"

#End Region

#Region "持有者、更新"
#End Region

#End Region




#Region "事件"

    ''' <summary>
    ''' ReleaseLicense fills f only as a failure message. Cancel False tells the frame the release
    ''' succeeded, while Cancel True returns the message so the frame can show it.
    ''' </summary>
    Private Sub OnLicenseDeactivateRequested(ByVal e As DockFrame, ByVal o As LicenseDeactivateRequestEventArgs) Handles _mainFrame.LicenseDeactivateRequested
        Dim f As String = String.Empty
        If ReleaseLicense(f) Then
            o.Cancel = False 'False=OK
        Else
            o.Message = f '解除失败要求提示信息
            o.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Works like the release handler. BorrowNetworkLicense leaves a message in s on failure, and
    ''' the handler passes it back with Cancel True.
    ''' </summary>
    Private Sub OnBorrowLicenseRequested(ByVal e As DockFrame, ByVal o As BorrowLicenseRequestEventArgs) Handles _mainFrame.BorrowLicenseRequested
        Dim s As String = String.Empty
        If BorrowNetworkLicense(s) Then
            o.Cancel = False
        Else
            o.Message = s
            o.Cancel = True '取消借用
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The secondary flag comes from CheckActivation rather than a single flag getter. Borrow type
    ''' and borrowed state are read only when the developer-mode flag is set; otherwise those fields
    ''' keep earlier values. The string fields do not match their names: _currentLanguage holds
    ''' ReleaseCaption, _helpUrl ReleaseMessage, _productName UserName, _serverAddress UserEmail,
    ''' _borrowNote ActivationKey. EmptyIfNull ensures none of them is Nothing.
    ''' </summary>
    Private Sub LoadLicenseState(ByVal e As ILicenseValidator, ByVal o As FeatureFlags)
        Me.UseRibbonTab = o.GetFlagF()
        Me._hasPrimaryLicense = o.GetFlagC()
        Me._hasSecondaryLicense = CheckActivation(o)
        Me._hasTertiaryLicense = o.GetFlagE()
        Me._isDeveloperMode = o.GetFlagI()
        Me._allowsLicenseSwitch = o.GetFlagG()
        Me._isLicenseActive = o.GetFlagH()
        Me._isBorrowAllowed = o.GetFlagJ()
        Broker.IsUltraLicense = o.GetFlagK()
        Me._isLicenseCheckEnabled = o.GetFlagL()
        Me._isLicenseHeld = o.GetFlagM()
        If _isDeveloperMode Then
            Me._borrowType = e.BorrowType '可借用
            Me._isNetworkLicenseBorrowed = e.IsNetworkBorrowed '网络借用
        End If
        Me.BuildNumber = o.GetCounter()
        Me._allowReleaseLicense = e.AllowRelease '是否可解除
        Me._currentLanguage = EmptyIfNull(e.ReleaseCaption)
        Me._helpUrl = EmptyIfNull(e.ReleaseMessage)
        Me.ShowExtraTools = e.AllowActivate
        Me._productName = EmptyIfNull(e.UserName)
        Me._userCompany = EmptyIfNull(e.UserCompany)
        Me._serverAddress = EmptyIfNull(e.UserEmail)
        Me._userPhone = EmptyIfNull(e.UserPhone)
        Me._borrowNote = EmptyIfNull(e.ActivationKey)
        Me._activationKey = EmptyIfNull(CStr(GetAdditionalLicenseInfo(e)))
    End Sub

    ''' <summary>
    ''' Configuration values come only from fields set by LoadLicenseState. Each assignment
    ''' overwrites whatever the frame held before.
    ''' </summary>
    Private Sub ApplyLicenseConfiguration()
        Dim config As FrameConfiguration = GetMainFrame().Configuration '帧配置中的授权信息

        config.LicenseInfo.AllowReleaseLicense = _allowReleaseLicense '是否可解除
        config.LicenseInfo.ReleaseLicenseCaption = _currentLanguage
        config.LicenseInfo.ReleaseLicenseMessage = _helpUrl
        config.LicenseInfo.LicenseHolderCompany = Me._userCompany '公司
        CType(GetLicenseInfo(config), LicenseConfiguration).LicenseHolderName = Me._productName '姓名
        config.LicenseInfo.LicenseHolderEMail = Me._serverAddress 'EMail
        config.LicenseInfo.LicenseHolderPhone = Me._userPhone '电话
        config.LicenseInfo.LicenseKey = Me._borrowNote '证书码
        SetAdditionalLicenseInfo(config.LicenseInfo, Me._activationKey)

        ' With UseRibbonTab set, the label is just the build-number format, and every other flag
        ' is ignored for the label. Otherwise a base label is chosen from the first set of
        ' primary, secondary and tertiary, and then it may be wrapped twice. For example, primary
        ' plus developer mode plus check-enabled gives the 11854 text, wrapped by the 11942
        ' format, then wrapped by 12092.
        If UseRibbonTab Then
            SetLicenseType(config.LicenseInfo, String.Format(ResourceStrings.StringTable.GetString(11798), BuildNumber))
        Else
            If _hasPrimaryLicense Then
                config.LicenseInfo.LicenseType = CStr(GetResourceString(11854))
            ElseIf _hasSecondaryLicense Then
                config.LicenseInfo.LicenseType = ResourceStrings.StringTable.GetString(11878)
            ElseIf _hasTertiaryLicense Then
                config.LicenseInfo.LicenseType = CStr(GetResourceString(11932))
            End If

            ' The wrapping steps read the current label back through GetMainFrame's configuration
            ' rather than through config. If no base label was set, they wrap whatever LicenseType
            ' held before.
            If _isDeveloperMode Then
                config.LicenseInfo.LicenseType = CStr(FormatStringWithOneArg(ResourceStrings.StringTable.GetString(11942), CType(GetLicenseInfo(GetFrameConfiguration(GetMainFrame())), LicenseConfiguration).LicenseType))
            ElseIf _allowsLicenseSwitch Then
                config.LicenseInfo.LicenseType = String.Format(ResourceStrings.StringTable.GetString(11984), CType(GetLicenseInfo(GetMainFrame().Configuration), LicenseConfiguration).LicenseType)
            ElseIf _isLicenseActive Then
                config.LicenseInfo.LicenseType = String.Format(ResourceStrings.StringTable.GetString(12034), CType(GetLicenseInfo(GetMainFrame().Configuration), LicenseConfiguration).LicenseType)
            End If

            If _isLicenseCheckEnabled Then
                SetLicenseType(config.LicenseInfo, FormatStringWithOneArg(ResourceStrings.StringTable.GetString(12092), GetMainFrame().Configuration.LicenseInfo.LicenseType))
            End If
        End If

        ' Borrow UI is touched only in developer mode. BorrowType.None hides both controls,
        ' Checkbox only turns the checkbox on, and Button only turns the button on. For the last
        ' two, the other control keeps its prior setting.
        If _isDeveloperMode Then
            CType(GetLicenseInfo(config), LicenseConfiguration).NetworkLicenseIsBorrowed = _isNetworkLicenseBorrowed
            Select Case Me._borrowType '可借用
                Case BorrowType.None
                    config.LicenseInfo.ShowBorrowLicenseCheckbox = False '显示借用开关关闭
                    CType(GetLicenseInfo(config), LicenseConfiguration).ShowBorrowLicenseButton = False
                Case BorrowType.Checkbox
                    SetShowBorrowLicenseCheckbox(config.LicenseInfo, True) '显示借用开关打开
                Case BorrowType.Button
                    CType(GetLicenseInfo(config), LicenseConfiguration).ShowBorrowLicenseButton = True
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Null and empty input both yield String.Empty, and any other string is returned unchanged.
    ''' </summary>
    Private Function EmptyIfNull(ByVal e As String) As String
        Dim o As String
        If Not String.IsNullOrEmpty(e) Then
            o = e
        Else
            o = String.Empty
        End If
        Return o
    End Function


    ''' <summary>
    ''' The first successful call caches the validator, and later calls return the cached instance
    ''' without repeating the checks. On any failure the cache is reset to Nothing, so the next call
    ''' starts over.
    ''' </summary>
    Private Function GetLicenseValidator() As ILicenseValidator '这是验证证书的类
        If Me._licenseValidator Is Nothing Then
            Dim o As CryptoTransformBase
            Dim cipher As CryptoTransformBase
            Dim s(2) As String
            ' The AppName comparison picks one of two pairings of decrypting key holder and
            ' encrypting profile. In the first pairing, all three init strings come from
            ' resources. In the second, AppName and _lastProjectPath are used, and the third
            ' string is empty.
            If Me.AppName = CStr(GetResourceString(11536)) Then
                o = New CryptoKeyHolder()
                cipher = New SecondaryKeyProfile()
                s(0) = cipher.EncryptString(ResourceStrings.StringTable.GetString(12120))
                s(1) = cipher.EncryptString(ResourceStrings.StringTable.GetString(12144))
                s(2) = cipher.EncryptString(ResourceStrings.StringTable.GetString(12150))
            Else
                o = New PrimaryKeyProfile()
                cipher = New ResourceDataHolder()
                s(0) = cipher.EncryptString(Me.AppName)
                s(1) = cipher.EncryptString(Me._lastProjectPath)
                s(2) = String.Empty
            End If
            Me._licenseValidator = Me.LoadValidatorFromAssembly()
            If Me._licenseValidator Is Nothing Then
                Return Nothing
            Else
                ' Challenge check: a random string of 10 characters is encrypted with cipher and
                ' passed to Authenticate. Decrypting the answer with o must give back the exact
                ' string. A mismatch reports an error, clears the cache and falls through to
                ' Return Nothing.
                Dim Str As String = GenerateRandomString(10)
                Dim decryption As String = Me._licenseValidator.Authenticate(cipher.EncryptString(Str))
                If Str <> o.DecryptString(decryption) Then '因为解密后的数据一定是加密之前的数据
                    ReportError(CStr(FormatStringWithOneArg(ResourceStrings.StringTable.GetString(12156), Me._copyrightText2)))
                    Me._licenseValidator = Nothing
                Else
                    ' Initialize is called only after the challenge passes. A validator that
                    ' reports not Valid afterwards is discarded.
                    Me._licenseValidator.Initialize(s)
                    If Not Me._licenseValidator.Valid Then
                        ReportError(String.Format(ResourceStrings.StringTable.GetString(12248), Me._copyrightText2))
                        Me._licenseValidator = Nothing
                        Return Nothing
                    End If
                    Return Me._licenseValidator
                End If
            End If
            Return Nothing
        End If
        Return Me._licenseValidator
    End Function


    ''' <summary>
    ''' The seed is the millisecond part of GetCurrentTime, so it is always between 0 and 999.
    ''' </summary>
    Private Function CreateRandom() As Random
        Thread.Sleep(1)
        Return New Random(GetCurrentTime().Millisecond)
    End Function


    ''' <summary>
    ''' A fresh Random is created for each character. Next(s.Length) picks an index from 0 to
    ''' s.Length - 1, and the loop fills indices 0 to e - 1.
    ''' </summary>
    Private Function GenerateRandomString(ByVal e As Integer) As String
        Dim o() As Char
        Dim s As String
        Dim lastIndex As Integer
        ReDim o(e)
        s = ResourceStrings.StringTable.GetString(12340)
        lastIndex = e - 1
        For r As Integer = 0 To lastIndex
            Dim A As Random = CreateRandom()
            o(r) = s.Chars(A.Next(s.Length))
        Next
        Return New String(o)
    End Function


    ''' <summary>
    ''' Assembly.LoadFrom throws if the file at _copyrightText2 cannot be loaded. The first exported
    ''' class that implements the interface named by resource 12416 is created through its
    ''' parameterless constructor. If no type matches, an error is reported and Nothing is returned.
    ''' </summary>
    Private Function LoadValidatorFromAssembly() As ILicenseValidator
        For Each o As Type In Assembly.LoadFrom(Me._copyrightText2).GetExportedTypes()
            If o.IsClass Then
                If o.GetInterface(CStr(GetResourceString(12416))) IsNot Nothing Then
                    Return CType(Activator.CreateInstance(o), ILicenseValidator)
                End If
            End If
        Next
        ReportError(String.Format(ResourceStrings.StringTable.GetString(12540), Me._copyrightText2))
        Return Nothing
    End Function


    ''' <summary>
    ''' A process counts as a match when it has a different Id, a nonzero main window handle and the
    ''' same name as GetProcessName returns for the current process. The first match returns False,
    ''' and if no process matches the result is True.
    ''' </summary>
    Private Function IsOtherInstanceRunning() As Boolean
        Dim current As Process = Process.GetCurrentProcess() '如果你想得到当前进程的信息，只需用：Dim thisPro As Process = Process.GetCurrentProcess()来完成这个任务就是了。
        Dim processes As Process() = Process.GetProcesses()
        For Each proc As Process In processes
            If proc.Id <> current.Id _
                AndAlso proc.MainWindowHandle.ToInt32() <> 0 _
                AndAlso proc.ProcessName = CStr(GetProcessName(current)) Then
                Return False
            End If
        Next
        Return True
    End Function

End Class
End Namespace
