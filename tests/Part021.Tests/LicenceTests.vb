Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Xunit

Public Class LicenceTests

    ''' <summary>
    ''' FrameFactory registers the licence with the core before it makes the main window; without a
    ''' valid licence it makes none.
    ''' </summary>
    <Fact>
    Public Sub LicenceCheckRefusesWithoutALicence()
        Dim factory As New FrameFactory()
        Assert.Null(factory.GetDockFrame(1, "not a licence"))
        Assert.Equal(Belritro.Simplebim.Developer.Core.Licensing.LicenseResult.CannotParseFormat, factory.LicenseResult)
    End Sub

End Class
