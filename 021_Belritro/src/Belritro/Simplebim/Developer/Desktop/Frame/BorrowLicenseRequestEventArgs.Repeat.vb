' Holds a cancel flag and a text message for a borrow-license request event; the message starts
' empty, and only code in the same assembly can create it.
Namespace Belritro.simplebim.Developer.Desktop.Frame
    Public Class BorrowLicenseRequestEventArgs
        Inherits EventArgs

        Public Property Cancel As Boolean
        Public Property Message As String

        Friend Sub New(cancel As Boolean)

            Me.Cancel = cancel
            Me.Message = String.Empty

        End Sub

    End Class
End Namespace
