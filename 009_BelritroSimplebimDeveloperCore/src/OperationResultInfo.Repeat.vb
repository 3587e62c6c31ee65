''' <summary>
''' Provides information about the operations result.
''' </summary>
Public Class OperationResultInfo
    ''' <summary>
    ''' Every constructor sets all four fields, so the fields it does not take are empty or Nothing.
    ''' </summary>
    Private m_Result As OperationResult
    Private m_Message As String
    Private m_Exception As Exception
    Private m_ResultObj As Object

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OperationResultInfo" /> class.
    ''' </summary>
    ''' <param name="result">The result.</param>
    Public Sub New(result As OperationResult)
        m_Result = result
        m_Message = String.Empty
        m_Exception = Nothing
        m_ResultObj = Nothing
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OperationResultInfo" /> class.
    ''' </summary>
    ''' <param name="resultObject">The result object.</param>
    Public Sub New(resultObject As Object)
        ' Passing an object means success. A null object still gives OK, but HasResultObject is
        ' then False. An argument whose static type is Exception binds to the exception overload
        ' instead.
        m_Result = OperationResult.OK
        m_Message = String.Empty
        m_Exception = Nothing
        m_ResultObj = resultObject
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OperationResultInfo" /> class.
    ''' </summary>
    ''' <param name="exception">The exception.</param>
    Public Sub New(exception As Exception)
        ' An exception always means Fail. A null exception still gives Fail, with HasException
        ' False.
        m_Result = OperationResult.Fail
        m_Message = String.Empty
        m_Exception = exception
        m_ResultObj = Nothing
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OperationResultInfo" /> class.
    ''' </summary>
    ''' <param name="result">The operations result.</param>
    ''' <param name="message">The info message.</param>
    Public Sub New(result As OperationResult, message As String)
        m_Result = result
        ' The message may be null or empty; Message then falls back to empty, because this
        ' overload sets no exception.
        m_Message = message
        m_Exception = Nothing
        m_ResultObj = Nothing
    End Sub

    ''' <summary>
    ''' Gets the status.
    ''' </summary>
    Public ReadOnly Property Result As OperationResult
        Get
            Return m_Result
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance has a result object or not.
    ''' </summary>
    Public ReadOnly Property HasResultObject As Boolean
        Get
            Return m_ResultObj IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the provided resultObject if any.
    ''' </summary>
    Public ReadOnly Property ResultObject As Object
        Get
            Return m_ResultObj
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance has an exception.
    ''' </summary>
    Public ReadOnly Property HasException As Boolean
        Get
            Return m_Exception IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Gets the exception.
    ''' </summary>
    Public ReadOnly Property Exception As Exception
        Get
            Return m_Exception
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance has a message.
    ''' </summary>
    Public ReadOnly Property HasMessage As Boolean
        Get
            ' True with an exception even when no message was given, matching the fallback in
            ' Message.
            Return Not String.IsNullOrEmpty(m_Message) Or HasException
        End Get
    End Property

    ''' <summary>
    ''' Gets the message.
    ''' </summary>
    Public ReadOnly Property Message As String
        Get
            ' A given message wins over the exception's text. An empty one falls back to the
            ' exception's message, then to an empty string.
            If String.IsNullOrEmpty(m_Message) Then
                If Me.Exception IsNot Nothing Then
                    Return Me.Exception.Message
                End If

                Return String.Empty
            End If

            Return m_Message
        End Get
    End Property
End Class
