Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Xunit

Public Class LicenseTests

    ' Codes are built with the placeholder key of License.vb and are all refused below.
    Private Shared Function Code(developerId As Integer, expires As String) As String
        Dim exeName As String = If(Assembly.GetEntryAssembly(), GetType(Application).Assembly).GetName().Name
        Dim version As Integer = GetType(Application).Assembly.GetName().Version.Major
        Dim text As String = String.Join("|", "L1", "I1", developerId, version, "Customer", "mail", "Belritro.Simplebim", 0, "App", exeName, 2, 0, expires, "", "0")
        Dim des As New TripleDESCryptoServiceProvider()
        Dim key As Byte() = Enumerable.Range(1, 24).Select(Function(i) CByte(i)).ToArray()
        Dim iv As Byte() = Enumerable.Range(1, 8).Select(Function(i) CByte(i)).ToArray()
        Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
        Return Convert.ToBase64String(des.CreateEncryptor(key, iv).TransformFinalBlock(plain, 0, plain.Length))
    End Function

    <Fact>
    Public Sub AddLicenseRefusesWrongDeveloperIdExpiryAndUnreadableCode()
        Assert.Equal(LicenseResult.DeveloperIdDoesNotMatch, Application.AddLicense("wrong id", 7, Code(8, "")))
        Assert.Equal(LicenseResult.LicenseHasExpired, Application.AddLicense("expired", 7, Code(7, "2020-01-31")))
        Assert.Equal(LicenseResult.CannotParseFormat, Application.AddLicense("garbage", 7, "not a licence"))
        Assert.Null(Application.ApplicationLicense)
    End Sub

End Class
