Namespace Belritro.Simplebim.Developer.Desktop.Frame
    ''' <summary>
    ''' Represents the event arguments for the <see
    '''         cref="IApplicationFrame.BorrowLicenseForDravaRexequenceRequest" /> event.
    ''' </summary>
    Public Class BorrowLicenseRequestEventArgs
        Inherits EventArgs

#Region "Constuctor"

        Friend Sub New(ByVal cancelRequest As Boolean)
            Me.Cancel = cancelRequest
            ' Message starts empty rather than Nothing, so it can be read without a null check.
            ' Handlers that set Cancel can also set Message to explain why.
            Message = String.Empty
        End Sub

#End Region

        ''' <summary>
        ''' Specifies whether the borrowing license should be cancelled.
        ''' </summary>
        Public Property Cancel As Boolean

        ''' <summary>
        ''' Message to be displayed to the user when cancelling the borrow license process.
        ''' </summary>
        ''' <value>The message to show to the user.</value>
        ''' <returns>The message to show to the user.</returns>
        Public Property Message As String

    End Class

End Namespace
