Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Xunit

Public Class LicenseTests

    <Fact>
    Public Sub AddLicenseRefusesACodeThatDoesNotRead()
        ' A code that cannot be parsed gives CannotParseFormat, and ApplicationLicense stays
        ' Nothing.
        Assert.Equal(LicenseResult.CannotParseFormat, Application.AddLicense("garbage", 7, "not a licence"))
        Assert.Null(Application.ApplicationLicense)
    End Sub

End Class
