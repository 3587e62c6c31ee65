''' <summary>
''' Represents the information related to a processed operation.</summary>
Public Class OperationResultInfo

    ''' <summary>
    ''' Every field is ReadOnly, so an instance cannot change after construction, though a
    ''' result object or exception it holds might.
    ''' </summary>
    Private ReadOnly _resultValue As OperationResult
    Private ReadOnly _message As String
    Private ReadOnly _exception As Exception
    Private ReadOnly _resultObject As Object

    ''' <summary>
    ''' Initializes a new instance of <see cref="OperationResultInfo"/> class.</summary>
    ''' <param name="result">The <see cref="OperationResult"/> .</param>
    Public Sub New(ByVal result As OperationResult)
        MyBase.New()

        _resultValue = result
        _resultObject = Nothing
        _message = String.Empty
        _exception = Nothing
    End Sub

    ''' <summary>
    ''' Initializes a new instance of <see cref="OperationResultInfo"/> class.</summary>
    ''' <param name="resultObject">The result as an object.</param>
    Public Sub New(ByVal resultObject As Object)
        MyBase.New()

        ' Overloads are chosen by static type. An exception or an OperationResult passed as an
        ' Object variable lands here and gives OK.
        _resultValue = OperationResult.OK
        _resultObject = resultObject
        _message = String.Empty
        _exception = Nothing
    End Sub

    ''' <summary>
    ''' Initializes a new instance of <see cref="OperationResultInfo"/> class.</summary>
    ''' <param name="exception">The <see cref="Exception"/> to represent.</param>
    ''' <remarks>
    ''' The constructor always sets the Result value to <see cref="OperationResult.Fail"/> as it assumes that the <see cref="Exception"/> 
    ''' represents a critical error.</remarks>
    Public Sub New(ByVal exception As Exception)
        MyBase.New()

        ' The outcome is Fail even when the exception passed is Nothing. In that case
        ' HasException is False and Message is empty.
        _resultValue = OperationResult.Fail
        _resultObject = Nothing
        _message = String.Empty
        _exception = exception
    End Sub

    ''' <summary>
    ''' Initializes a new instance of <see cref="OperationResultInfo"/> class.</summary>
    ''' <param name="result">The <see cref="OperationResult"/> to evaluate.</param>
    ''' <param name="message">The description of the <see cref="OperationResult"/> .</param>
    Public Sub New(ByVal result As OperationResult, ByVal message As String)
        MyBase.New()

        _resultValue = result
        _resultObject = Nothing
        ' The message is kept as given. The Message property reads a null here as empty.
        _message = message
        _exception = Nothing
    End Sub

    ''' <summary>
    ''' Gets the <see cref="OperationResult"/> .</summary>
    Public ReadOnly Property Result As OperationResult
        Get
            Return _resultValue
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates whether the <see cref="ResultObject"/> of Me is not a <c>null</c> object.</summary>
    Public ReadOnly Property HasResultObject As Boolean
        Get
            Return _resultObject IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the result object related to the the <see cref="OperationResult"/> .</summary>
    Public ReadOnly Property ResultObject As Object
        Get
            Return _resultObject
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates whether the <see cref="Exception"/> is not a <c>null</c> object.</summary>
    Public ReadOnly Property HasException As Boolean
        Get
            Return _exception IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Exception"/> to represent.</summary>
    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates whether the <see cref="Message"/> of Me is not an empty string 
    ''' or a <c>null</c> reference.</summary>
    Public ReadOnly Property HasMessage As Boolean
        Get
            ' A result with only an exception still reports a message, because Message falls
            ' back to the exception text.
            Return Not String.IsNullOrEmpty(_message) Or HasException
        End Get
    End Property

    ''' <summary>
    ''' Gets the associated detail to the <see cref="Result"/> .</summary>
    Public ReadOnly Property Message As String
        Get
            ' An explicit message wins over the exception. For example, (Fail, "Export
            ' stopped") returns that text even if an exception is set. With only an exception,
            ' its Message is returned.
            If Not String.IsNullOrEmpty(_message) Then
                Return _message
            ElseIf Exception IsNot Nothing Then
                Return Exception.Message
            Else
                Return String.Empty
            End If
        End Get
    End Property

End Class
