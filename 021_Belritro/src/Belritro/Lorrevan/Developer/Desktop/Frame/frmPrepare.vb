Namespace Belritro.Lorrevan.Developer.Desktop.Frame

    Partial Public Class frmPrepare
    End Class

End Namespace
