' Carries an extension's name, version, image and URL as settable properties.
Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Public Class PlatformExtension

        ''' <summary>
        ''' Friend, so only this assembly creates instances.
        ''' </summary>
        Friend Sub New()

            MyBase.New()

        End Sub

        Public Property Name As String

        Public Property Version As String

        Public Property Image As Image

        Public Property Url As String

    End Class

End Namespace
