Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Class AboutDialog
    Inherits System.Windows.Forms.Form

End Class
End Namespace
