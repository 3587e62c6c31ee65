' Pairs a style library's name with its path.
Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Public Class StyleLibraryInfo

        ''' <summary>
        ''' Stores both values unchecked, so either may be Nothing.
        ''' </summary>
        Friend Sub New(name As String, path As String)

            MyBase.New()

            Me.Name = name
            Me.Path = path

        End Sub

        Public Property Name As String

        Public Property Path As String

    End Class

End Namespace
