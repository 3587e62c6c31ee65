Namespace Belritro.simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Manages model views
    ''' </summary>
    Public Class ModelViewManager

        ''' <summary>
        ''' Holds no state; the constructor does nothing beyond creating the instance.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
