Imports System.IO
Imports Belritro.Simplebim.Developer.Core

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Event arguments for model file export completed events.
    ''' </summary>
    Public Class ModelFileExportCompletedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="exportFileInfo">file information for exported file</param>
        Public Sub New(result As OperationResult,
                       exportFileInfo As FileInfo)

            ' FailReason is set to String.Empty rather than Nothing, so callers can read it
            ' without a null check. No constructor checks Result against the other values it is
            ' given.
            Me.Result = result
            Me.FailReason = String.Empty
            Me.InnerException = Nothing
            Me.ExportFileInfo = exportFileInfo
        End Sub

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="innerException">exception that caused the failure</param>
        ''' <param name="_exportFileInfo">file information for exported file</param>
        Public Sub New(result As OperationResult,
                       innerException As Exception,
                       _exportFileInfo As FileInfo)
            Me.Result = result
            ' HasFailReason is false here, so GetFailMessage returns only the exception's Message.
            Me.FailReason = String.Empty
            Me.InnerException = innerException
            ' The underscore in this parameter name does not matter; the value is stored as
            ' ExportFileInfo like in the other overloads.
            Me.ExportFileInfo = _exportFileInfo
        End Sub

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="failReason">reason why the operation failed</param>
        ''' <param name="innerException">exception that caused the failure</param>
        ''' <param name="exportFileInfo">file information for exported file</param>
        Public Sub New(result As OperationResult,
                       failReason As String,
                       innerException As Exception,
                       exportFileInfo As FileInfo)
            Me.Result = result
            ' failReason is stored as given and may be Nothing or empty. HasFailReason treats both
            ' as no reason.
            Me.FailReason = failReason
            Me.InnerException = innerException
            Me.ExportFileInfo = exportFileInfo
        End Sub

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="failReason">reason why the operation failed</param>
        ''' <param name="exportFileInfo">file information for exported file</param>
        Public Sub New(result As OperationResult,
                       failReason As String,
                       exportFileInfo As FileInfo)
            Me.Result = result
            Me.FailReason = failReason
            Me.InnerException = Nothing
            Me.ExportFileInfo = exportFileInfo
        End Sub

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="failReason">reason why the operation failed</param>
        ''' <param name="innerException">exception that caused the failure</param>
        Public Sub New(result As OperationResult,
                       failReason As String,
                       innerException As Exception)
            Me.Result = result
            Me.FailReason = failReason
            Me.InnerException = innerException
            ' ExportFileInfo is Nothing whenever no file is passed, so handlers must check it
            ' before use, even when Result reports success.
            Me.ExportFileInfo = Nothing
        End Sub

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="failReason">reason why the operation failed</param>
        Public Sub New(result As OperationResult, failReason As String)
            Me.Result = result
            Me.FailReason = failReason
            Me.InnerException = Nothing
            Me.ExportFileInfo = Nothing
        End Sub

        ''' <summary>
        ''' Creates a new model file export completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        Public Sub New(result As OperationResult)
            Me.Result = result
            Me.FailReason = String.Empty
            Me.InnerException = Nothing
            Me.ExportFileInfo = Nothing
        End Sub

        ''' <summary>
        ''' Gets the information for the exported file.
        ''' </summary>
        ''' <returns>the information for the exported file</returns>
        Public ReadOnly Property ExportFileInfo As FileInfo

        ''' <summary>
        ''' Gets the operations result.
        ''' </summary>
        ''' <returns>the operation result</returns>
        Public ReadOnly Property Result As OperationResult

        ''' <summary>
        ''' Gets the fail reason.
        ''' </summary>
        ''' <returns>the fail reason</returns>
        Public ReadOnly Property FailReason As String

        ''' <summary>
        ''' Gets the inner exception.
        ''' </summary>
        ''' <returns>the inner exception</returns>
        Public ReadOnly Property InnerException As Exception

        ''' <summary>
        ''' Gets a value indicating whether the event instance contains fail reason information.
        ''' </summary>
        ''' <returns>true if fail reason available; false otherwise</returns>
        Public ReadOnly Property HasFailReason As Boolean
            Get
                ' IsNullOrEmpty covers both a Nothing reason passed to a constructor and the
                ' String.Empty default.
                Return Not String.IsNullOrEmpty(FailReason)
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the event instance contains exception data.
        ''' </summary>
        ''' <returns>true if exception data is available; false otherwise</returns>
        Public ReadOnly Property HasInnerException As Boolean
            Get
                Return InnerException IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the fail message.
        ''' </summary>
        ''' <returns>the fail message</returns>
        Public Function GetFailMessage() As String
            ' If there is neither a reason nor an exception, the result is an empty string, never
            ' Nothing.
            Dim message As String = String.Empty

            If HasFailReason Then
                message = FailReason
            End If

            If HasInnerException Then
                ' The newline is added only when both parts are present, so a message with only an
                ' exception does not start with a blank line. For example, reason "Write failed"
                ' with an exception message "Access denied" gives those two texts on two lines.
                If HasFailReason Then
                    message = message & Environment.NewLine
                End If
                ' Only the top-level exception's Message is used. Any exceptions nested inside it
                ' are not included.
                message = message & InnerException.Message
            End If

            Return message
        End Function
    End Class
End Namespace
