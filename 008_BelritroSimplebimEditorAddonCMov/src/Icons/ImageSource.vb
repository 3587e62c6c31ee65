' Missing from the first commit: the images the CMovie buttons show (ControlCMovie.designer.vb),
' read from Icons/ImageSource.resx.
Namespace Icons

    Friend NotInheritable Class ImageSource

        Private Shared ReadOnly Resources As New Global.System.Resources.ResourceManager("Icons.ImageSource", GetType(ImageSource).Assembly)

        Friend Shared Function Play_32x32() As Image
            Return CType(Resources.GetObject("Play_32x32"), Image)
        End Function

        Friend Shared Function Render_32x32() As Image
            Return CType(Resources.GetObject("Render_32x32"), Image)
        End Function

    End Class

End Namespace
