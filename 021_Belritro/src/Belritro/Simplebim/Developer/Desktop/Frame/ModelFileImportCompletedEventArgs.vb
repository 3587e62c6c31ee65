Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Event arguments for model file import completed events.
    ''' </summary>
    Public Class ModelFileImportCompletedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Creates a new model file import completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="model">imported model</param>
        ''' <param name="isMainModel">true if import was a main model; false otherwise</param>
        ''' <param name="failReason">reason why import failed, if any</param>
        ''' <param name="innerException">exception that caused import to fail, if any</param>
        Public Sub New(result As OperationResult,
                       model As Model,
                       isMainModel As Boolean,
                       failReason As String,
                       innerException As Exception)
            ' All values are stored as given with no defaults, so FailReason and Model may be
            ' Nothing. HasFailReason treats a Nothing reason the same as an empty one.
            Me.Result = result
            Me.Model = model
            Me.IsMainModel = isMainModel
            Me.FailReason = failReason
            Me.InnerException = innerException
        End Sub

        ''' <summary>
        ''' Creates a new model file import completed event.
        ''' </summary>
        ''' <param name="result">operation result</param>
        ''' <param name="model">imported model</param>
        ''' <param name="isMainModel">true if import was a main model; false otherwise</param>
        ''' <param name="failReason">reason why import failed, if any</param>
        Public Sub New(result As OperationResult,
                       model As Model,
                       isMainModel As Boolean,
                       failReason As String)
            ' This overload passes Nothing as the inner exception, so HasInnerException is false
            ' and GetFailMessage returns only the reason.
            Me.New(result, model, isMainModel, failReason, Nothing)
        End Sub

        ''' <summary>
        ''' Gets the operations result.
        ''' </summary>
        ''' <returns>the operation result</returns>
        Public ReadOnly Property Result As OperationResult

        ''' <summary>
        ''' Gets the imported model.
        ''' </summary>
        ''' <returns>the imported model</returns>
        Public ReadOnly Property Model As Model

        ''' <summary>
        ''' Gets a value indicating whether the imported model is a main model.
        ''' </summary>
        ''' <returns>true if the imported model is a main model; false otherwise</returns>
        Public ReadOnly Property IsMainModel As Boolean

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
                ' IsNullOrEmpty is needed because the constructors keep a Nothing failReason as
                ' is.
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
            ' Returns an empty string, not Nothing, when there is neither a reason nor an
            ' exception.
            Dim message As String = String.Empty

            If HasFailReason Then
                message = FailReason
            End If

            If HasInnerException Then
                ' The separator is added only when both parts exist. For example, "Parse error"
                ' and an exception message "Bad header" give two lines. Only the top-level
                ' exception's Message is used.
                If HasFailReason Then
                    message = message & Environment.NewLine
                End If
                message = message & InnerException.Message
            End If

            Return message
        End Function
    End Class
End Namespace
