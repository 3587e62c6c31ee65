Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Manages creation and loading of <see cref="Core.DataCube.DataModel.Model"></see>
    ''' in an application.
    ''' </summary>
    Public Class ModelManager

        ''' <summary>
        ''' The class holds no state, and this constructor does nothing.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Namespace
