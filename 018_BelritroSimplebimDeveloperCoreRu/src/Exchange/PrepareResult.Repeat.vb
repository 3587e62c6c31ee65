Namespace Exchange
    ''' <summary>
    ''' contains a <strong>OperationResult</strong>, a fail reason and an InnerException (Exception). Fail Reason and InnerException are optional. 
    ''' </summary>
    Public Class PrepareResult

#Region "properties"

        Public ReadOnly Property Result As OperationResult

        Public ReadOnly Property FailReason As String
        Public ReadOnly Property InnerException As Exception

        Public ReadOnly Property HasFailReason() As Boolean
            Get
                ' An empty reason counts as no reason, the same as Nothing.
                Return Not String.IsNullOrEmpty(Me.FailReason)
            End Get
        End Property

        Public ReadOnly Property HasInnerException() As Boolean
            Get
                Return Not Me.InnerException Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Joins the fail reason and the exception message, with a line break only when both exist.
        ''' Example: reason "Missing file" and exception message "Access denied" give two lines;
        ''' with neither, the result is an empty string.
        ''' </summary>
        Function GetFailMessage() As String
            Dim message As String

            message = String.Empty

            If Me.HasFailReason Then
                message += Me.FailReason
            End If

            If Me.HasInnerException Then
                If Me.HasFailReason Then
                    message += Environment.NewLine
                End If
                message += Me.InnerException.Message
            End If

            Return message
        End Function
#End Region

#Region "ctors"

        ''' <summary>
        ''' retrieves a new pre-filled instance of PrepareResult
        ''' </summary>
        ''' <param name="result">result of the operation</param>
        ''' <param name="failReason">OPTIONAL: the reason why the preparation has failed</param>
        ''' <param name="innerException">OPTIONAL: the Exception that describes the reason of the fail</param>
        Public Sub New(result As OperationResult, failReason As String, innerException As Exception)
            Me.Result = result
            Me.FailReason = failReason
            Me.InnerException = innerException
        End Sub

        ''' <summary>
        ''' Leaves InnerException as Nothing, so HasInnerException is False.
        ''' </summary>
        Public Sub New(result As OperationResult, failReason As String)
            Me.New(result, failReason, Nothing)
        End Sub

#End Region

    End Class
End Namespace
