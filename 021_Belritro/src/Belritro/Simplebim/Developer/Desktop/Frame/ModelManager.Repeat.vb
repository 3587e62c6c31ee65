Namespace Belritro.simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Manages application models
    ''' </summary>
    Public Class ModelManager

        ''' <summary>
        ''' Holds no state; the constructor does nothing beyond creating the instance.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
