''' <summary>
''' Validation result for a string value; SetDisposed sets a disposed flag once, and repeat calls
''' change nothing.
''' </summary>
Public Class StringValueValidationResult
    Inherits ValueValidationResult
    Private _disposed As Boolean

    Friend Sub New(ByVal value As String)
        MyBase.New(value)
    End Sub

    Friend Sub SetDisposed()
        If Not _disposed Then
            _disposed = True
        End If
    End Sub
End Class
