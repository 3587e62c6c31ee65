' Carries a help-menu image and an application-menu flag as settable properties.
Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Public Class RibbonOverride

        Friend Sub New()

            MyBase.New()

        End Sub

        Public Property HelpMenuImage As Image

        ''' <summary>
        ''' False unless set, since the constructor leaves it.
        ''' </summary>
        Public Property ShowAboutInApplicationMenu As Boolean

    End Class

End Namespace
