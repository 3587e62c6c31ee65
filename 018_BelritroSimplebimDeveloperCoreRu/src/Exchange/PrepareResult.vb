Namespace Exchange

    ''' <summary>
    ''' Defines result for sequence preparation
    ''' </summary>
    Public Class PrepareResult

        Public Sub New(result As OperationResult, failReason As String, innerException As Exception)
            _failReason = failReason
            _innerException = innerException
            Me.Result = result
        End Sub

        Public Sub New(result As OperationResult, failReason As String)
            ' Same as the full constructor with no inner exception.
            Me.New(result, failReason, Nothing)
        End Sub

        ''' <summary>
        ''' Defines general result of preparation
        ''' </summary>
        Public ReadOnly Property Result As OperationResult

        ''' <summary>
        ''' Defines more detailed reason, why preparation failed (not filled when everything was successfull)
        ''' </summary>
        Public ReadOnly Property FailReason As String
            Get
                Return _failReason
            End Get
        End Property

        ''' <summary>
        ''' Defines inner exception which caused failure of importer during preparation
        ''' </summary>
        Public ReadOnly Property InnerException As Exception
            Get
                Return _innerException
            End Get
        End Property

        Public ReadOnly Property HasFailReason As Boolean
            Get
                ' An empty reason counts as no reason.
                Return Not String.IsNullOrEmpty(_failReason)
            End Get
        End Property

        Public ReadOnly Property HasInnerException As Boolean
            Get
                Return _innerException IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' A reason "Timeout" and an exception message "Closed" give "Timeout", a new line, then
        ''' "Closed". With neither, the result is an empty string, never Nothing.
        ''' </summary>
        Public Function GetFailMessage() As String
            Dim message As String = String.Empty
            If HasFailReason Then message &= FailReason
            If HasInnerException Then
                If HasFailReason Then message &= Environment.NewLine
                message &= InnerException.Message
            End If

            Return message
        End Function

        Private ReadOnly _failReason As String

        Private ReadOnly _innerException As Exception

    End Class

End Namespace
