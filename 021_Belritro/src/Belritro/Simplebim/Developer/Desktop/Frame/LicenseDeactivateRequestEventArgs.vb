' Event data for a license deactivation request: a cancel flag set at construction and a message
' that starts empty, both writable afterward.
Imports Belritro.Lorrevan.Developer.Core.Application

Namespace Belritro.Simplebim.Developer.Desktop.Frame

#Region "LicenseDeactivateRequestEventArgs"

    ''' <summary>
    ''' License Deactivate Request EventArgs
    ''' </summary>

    Public Class LicenseDeactivateRequestEventArgs
        Inherits EventArgs

#Region "Constructor"

        ''' <summary>
        ''' Friend, so only code in the same assembly can create these arguments.
        ''' </summary>
        Friend Sub New(ByVal cancelRequest As Boolean)

            Me.Cancel = cancelRequest
            ' Starts as an empty string rather than Nothing.
            Message = String.Empty

        End Sub

#End Region

#Region "Public Properties"

        Public Property Cancel As Boolean
        Public Property Message As String

#End Region

    End Class

#End Region

End Namespace
