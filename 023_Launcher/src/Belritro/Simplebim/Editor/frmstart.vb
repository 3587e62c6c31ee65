' Declares the frmStart form class, with an empty body.
Namespace Belritro.Simplebim.Editor
Public Class frmStart

End Class
End Namespace
