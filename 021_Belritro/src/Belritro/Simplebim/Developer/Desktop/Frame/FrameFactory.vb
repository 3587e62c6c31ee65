' Builds a DockFrame only after licensing passes. Every public GetDockFrame overload funnels into
' the seven-argument one. That overload registers the caller's license code, then registers a
' second key derived from the application license, and only then assembles the frame. The derived
' key is a text of license fields joined by a separator, encrypted with TripleDES using _key and
' _iv, and Base64-encoded. Frame assembly scans the loaded assemblies for the core version and for
' the newest member of a token-consistent assembly family, and every failure returns Nothing with
' a reason left in ErrorMessage.
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Microsoft.VisualBasic.ApplicationServices


Namespace Belritro.Simplebim.Developer.Desktop.Frame
Public Class FrameFactory
    Inherits Object

    ''' <summary>
    ''' Key and initialization vector given to the TripleDES encryptor in the string overload of
    ''' _GetPublicKeyToken, so the derived license key depends on both byte for byte.
    ''' </summary>
    Private _key As Byte()
    Private _iv As Byte()

    ''' <summary>
    ''' Written only on failure paths, so it is meaningful only after a GetDockFrame call has
    ''' returned Nothing.
    ''' </summary>
    Public ReadOnly Property ErrorMessage As String

    ''' <summary>
    ''' Holds the result of the first AddLicense call alone; it can read Valid even when the later
    ''' license check or frame assembly fails.
    ''' </summary>
    Public ReadOnly Property LicenseResult As LicenseResult


#Region "Public Shared Properties"

#Region "OSVersion"
    ''' <summary>
    ''' Any architecture other than Bit32 is labelled 64bit, and the service pack is added only when
    ''' it is not blank, e.g. name, version, then " 64bit" with nothing between.
    ''' </summary>
    Public Shared ReadOnly Property OsVersion As String
        Get
            Dim versionText As String = String.Format("{0} {1}", OSInfo.Name, OSInfo.GetVersion())

            If Not String.IsNullOrWhiteSpace(OSInfo.GetServicePack()) Then
                versionText += " " + OSInfo.GetServicePack()
            End If

            If OSInfo.GetArchitecture() = OSInfo.Architecture.Bit32 Then
                versionText += " 32bit"
            Else
                versionText += " 64bit"
            End If

            Return versionText
        End Get
    End Property
#End Region

#End Region

#Region "Public functions"

#Region "Public functions"

#Region "GetDockFrame"

    ''' <summary>
    ''' Passes an empty customer id and no lists; the block lists end up empty, while the allow
    ''' lists stay Nothing all the way to the DockFrame constructor.
    ''' </summary>
    Public Function GetDockFrame(ByVal developerId As Integer, ByVal licenseCode As String) As DockFrame

        Return GetDockFrame(developerId, licenseCode, String.Empty, Nothing, Nothing)

    End Function
    Public Function GetDockFrame(ByVal developerId As Integer, ByVal licenseCode As String, ByVal assemblyBlockList As List(Of String), ByVal moduleBlockList As List(Of String)) As DockFrame

        Return GetDockFrame(developerId, licenseCode, String.Empty, assemblyBlockList, moduleBlockList)

    End Function

    Public Function GetDockFrame(ByVal developerId As Integer, ByVal licenseCode As String, ByVal customerId As String) As DockFrame

        Return Me.GetDockFrame(developerId, licenseCode, customerId, Nothing, Nothing)

    End Function
    Public Function GetDockFrame(ByVal developerId As Integer, ByVal licenseCode As String, ByVal customerId As String, ByVal assemblyBlockList As List(Of String), ByVal moduleBlockList As List(Of String)) As DockFrame

        Return GetDockFrame(developerId, licenseCode, customerId, assemblyBlockList, moduleBlockList, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' The order matters: the caller's code is registered first, then the derived key, and the
    ''' frame is built only if both give Valid.
    ''' </summary>
    Public Function GetDockFrame(ByVal developerId As Integer, ByVal licenseCode As String, ByVal customerId As String, ByVal assemblyBlockList As List(Of String), ByVal moduleBlockList As List(Of String), ByVal assemblyAllowList As List(Of String), ByVal moduleAllowList As List(Of String)) As DockFrame

        Dim addResult As LicenseResult = Core.Application.AddLicense(Core.Application.Name, developerId, licenseCode, customerId)

        ' Stored before the validity test so callers can read the raw result even when Nothing is
        ' returned.
        Me._licenseResult = addResult

        ' ExpiredApplication gets its own message; every other non-Valid result shares one
        ' message.
        If (addResult <> Core.Licensing.LicenseResult.Valid) Then
            Select Case addResult
                Case Core.Licensing.LicenseResult.ExpiredApplication
                    Me._errorMessage = "onez!"
                Case Else
                    Me._errorMessage = "twaz!"
            End Select

            Return Nothing
        End If

        If Not Me._CheckLicense(developerId) Then
            Return Nothing
        End If
        ' Only the assembly block list is defaulted here; _GetDockFrame defaults both block lists
        ' again.
        If (assemblyBlockList Is Nothing) Then
            assemblyBlockList = New List(Of String)()
        End If

        Return Me._GetDockFrame(assemblyBlockList, moduleBlockList, assemblyAllowList, moduleAllowList)

    End Function

#End Region

#End Region 'Public Methods

#End Region

#Region "Private methods"

#Region "GetDockFrame"

#Region "GetBimDataDockFrame private"
    ''' <summary>
    ''' All exceptions are caught and turned into an ErrorMessage carrying the exception text, so
    ''' this method returns either a configured frame or Nothing.
    ''' </summary>
    Private Function _GetDockFrame(ByVal assemblyBlockList As List(Of String), ByVal moduleBlockList As List(Of String), ByVal assemblyAllowList As List(Of String), ByVal moduleAllowList As List(Of String)) As DockFrame

        Dim frameVersion As String = String.Empty
        Dim coreVersion As String = ""
        Dim imagingVersion As String = ""
        Dim newestImagingVersion As System.Version = Nothing

        Try
            Dim tg = New Transparency(TransparencyType.Undefined)
            Dim f = New Core.GuidCollection
            ' When the Common assembly appears more than once, the last match sets coreVersion,
            ' while the family assemblies are reduced to the newest one.
            For Each loadedAssembly As Assembly In My.Application.Info.LoadedAssemblies
                Dim assemblyDetails = New AssemblyInfo(loadedAssembly)

                If (assemblyDetails.AssemblyName = "JalroNia.Desktop.Common") Then
                    coreVersion = New Core.Version(assemblyDetails.Version).ToString()
                End If

                ' The first family assembly fixes the token that every later member must match;
                ' one mismatch clears imagingVersion and stops the scan, which then fails below.
                If (assemblyDetails.AssemblyName.StartsWith("JalroNia.Belritro")) Then
                    If (imagingVersion = "") Then
                        imagingVersion = New Core.Version(assemblyDetails.Version).ToString()
                        newestImagingVersion = assemblyDetails.Version
                        frameVersion = _GetPublicKeyToken(assemblyDetails) 'Aktuális pk-token csomagontra

                    Else
                        If Not frameVersion = Me._GetPublicKeyToken(assemblyDetails) Then 'Összee kell hogy passzoljon a token 
                            imagingVersion = ""
                            Exit For
                        End If
                        ' The newest version is chosen by comparing the assembly versions as
                        ' numbers, not as formatted text.
                        If (assemblyDetails.Version > newestImagingVersion) Then
                            imagingVersion = New Core.Version(assemblyDetails.Version).ToString()
                            newestImagingVersion = assemblyDetails.Version
                        End If
                    End If

                End If

            Next
            ' Empty here means no family assembly was loaded or the tokens disagreed.
            If (imagingVersion = "") Then
                Me._errorMessage = "ızırz!"

                Return Nothing
            End If
            If (coreVersion = "") Then
                Me._errorMessage = "qeqzqs"

                Return Nothing
            End If
            If (assemblyBlockList Is Nothing) Then
                assemblyBlockList = New List(Of String)()
            End If
            ' The DockFrame always receives non-null block lists, but the allow lists are passed
            ' on as given, possibly Nothing.
            If (moduleBlockList Is Nothing) Then
                moduleBlockList = New List(Of String)()
            End If
            Dim newFrame = New DockFrame(assemblyBlockList, moduleBlockList, assemblyAllowList, moduleAllowList)
            newFrame.Configuration.SetFrameVersion(imagingVersion)
            newFrame.Configuration.SetCoreVersion(coreVersion)

            ' Records the host application's version, not the frame or core version, and only once
            ' both version checks have passed.
            Core.Application.Version = New Core.Version(My.Application.Info.Version)

            Return newFrame
        Catch exception As System.Exception
            Me._errorMessage = String.Format("{0} <{1}>", "LKllaww", exception.Message)
            Return Nothing
        End Try
    End Function
#End Region

    Private Function _GetPublicKeyToken(ByVal ai As AssemblyInfo) As String
        Return String.Format("{0}.{1}.{2}", ai.Version.Major, ai.Version.MajorRevision, ai.Version.Minor)
    End Function

#End Region

    Private Function _CheckLicense(ByVal developerId As Integer) As Boolean
        Dim result As Boolean
        Dim checkResult As Core.Licensing.LicenseResult
        Dim assemblyName As String
        Dim productCode As String
        Dim majorVersion As Integer
        Dim licenseKey As String
        Dim sb As StringBuilder
        Dim appLicense As License
        Dim expirationDate As String
        Dim date_ As Date
        Dim i As Integer
        Dim licenseNum As Integer

        assemblyName = My.Application.Info.AssemblyName

        ' Uses the major version of the assembly that defines Core.Application, not of the running
        ' application.
        majorVersion = New AssemblyInfo(GetType(Core.Application).Assembly).Version.Major

        productCode = "PRODUCT_CODE"

        appLicense = Core.Application.ApplicationLicense

        ' Field order is fixed: developer id, application name, assembly name, product code, major
        ' version, "NO", license type as a number, evaluation days, expiration, then options; any
        ' change alters the derived key.
        sb = New StringBuilder
        sb.Append(developerId)
        sb.Append("----------------------------------------------------------------------------------------------")
        sb.Append(Core.Application.Name)
        sb.Append("----------------------------------------------------------------------------------------------")
        ' Separator occurrences inside the name are replaced so that a field cannot be mistaken
        ' for a field boundary.
        sb.Append(assemblyName.Replace("----------------------------------------------------------------------------------------------", "REPLACEMENT"))
        sb.Append("----------------------------------------------------------------------------------------------")
        sb.Append(productCode.Replace("----------------------------------------------------------------------------------------------", "REPLACEMENT"))
        sb.Append("----------------------------------------------------------------------------------------------")
        sb.Append(majorVersion)
        sb.Append("----------------------------------------------------------------------------------------------")
        sb.Append("NO")
        sb.Append("----------------------------------------------------------------------------------------------")
        sb.Append(CInt(appLicense.LicenseType).ToString())
        sb.Append("----------------------------------------------------------------------------------------------")
        sb.Append(appLicense.EvaluationDays.ToString())
        sb.Append("----------------------------------------------------------------------------------------------")

        'expiration date
        If appLicense.HasFixedExpirationDate Then
            date_ = appLicense.FixedExpirationDate
            ' Month and day are zero-padded, so month 3 and day 7 give ".03.07".
            expirationDate = String.Format("{0}.{1}.{2}", date_.Year, date_.Month.ToString().PadLeft(2, "0"c), date_.Day.ToString().PadLeft(2, "0"c))
        Else
            expirationDate = "NO"
        End If
        sb.Append(expirationDate)

        ' Options are indexed from 1 and appended with no separator between them, e.g. three
        ' options give "YESNOYES" after one leading separator.
        If appLicense.OptionCount > 0 Then
            sb.Append("----------------------------------------------------------------------------------------------")
            licenseNum = appLicense.OptionCount
            For i = 1 To licenseNum
                sb.Append(_GetOptionText(appLicense.GetOption(i)))
            Next
        End If

        licenseKey = _GetPublicKeyToken(sb.ToString())

        'license check
        checkResult = Core.Application.AddLicense(Core.Application.Name, developerId, licenseKey)

        ' The derived key is registered without a customer id, and any result other than Valid is
        ' reported by its enum name.
        If checkResult = Core.Licensing.LicenseResult.Valid Then
            result = True
        Else
            Me._errorMessage = "LICENSE_ERROR: " & checkResult.ToString()
            result = False
        End If

        Return result
    End Function

    Private Function _GetOptionText(ByVal value As Boolean) As String
        Dim text As String
        If value Then
            text = "YES"
        Else
            text = "NO"
        End If
        Return text
    End Function

    ''' <summary>
    ''' Same name as the version-token overload but unrelated: this one encrypts the text with
    ''' TripleDES and returns Base64.
    ''' </summary>
    Private Function _GetPublicKeyToken(ByVal input As String) As String
        Dim data As Byte()
        Dim encryptor As ICryptoTransform
        Dim memory As MemoryStream
        Dim encrypted As Byte()

        data = New UTF8Encoding().GetBytes(input)
        encryptor = New TripleDESCryptoServiceProvider().CreateEncryptor(_key, _iv)
        memory = New MemoryStream()
        Dim encryptStream As New CryptoStream(memory, encryptor, CryptoStreamMode.Write)
        encryptStream.Write(data, 0, data.Length)
        ' FlushFinalBlock writes the padded last block; without it the stream would be short of
        ' its last bytes. The output length is a multiple of 8, e.g. a 17-byte input gives 24
        ' bytes.
        encryptStream.FlushFinalBlock()
        memory.Position = 0
        ' The array is sized to the whole stream, so the single Read fills it from the rewound
        ' position.
        encrypted = New Byte(CInt(memory.Length - 1)) {}
        memory.Read(encrypted, 0, CInt(memory.Length))
        encryptStream.Close()

        ' Base64 turns n bytes into 4 × ceil(n/3) characters, so 24 encrypted bytes give a
        ' 32-character key.
        Return Convert.ToBase64String(encrypted)
    End Function

#End Region
End Class
End Namespace
