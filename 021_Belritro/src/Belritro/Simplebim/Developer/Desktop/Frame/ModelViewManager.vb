Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Manages creation, logging and other tasks for <see cref="ModelView.BaseModelView"></see>
    ''' implementations.
    ''' </summary>
    Public Class ModelViewManager

        ''' <summary>
        ''' The class holds no state, and this constructor does nothing.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Namespace
