Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

End Class
End Namespace
