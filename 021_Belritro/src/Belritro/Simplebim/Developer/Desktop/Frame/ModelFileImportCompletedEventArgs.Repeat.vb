' Carries the outcome of a model file import to event handlers: an OperationResult, the imported
' Model, whether it is the main model, and optional failure text and an exception. The shorter
' constructor forwards to the full one, and the values are then exposed only through read-only
' properties. GetFailMessage combines the failure text and the exception message in the same way
' as the export event arguments.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Belritro.simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Event arguments for a completed model file import
    ''' </summary>
    Public Class ModelFileImportCompletedEventArgs
        Inherits EventArgs

#Region "Members"

        Private _result As OperationResult
        Private _model As Model
        Private _isMainModel As Boolean
        Private _failReason As String
        Private _innerException As Exception

#End Region

#Region "Constructors"

        ''' <summary>
        ''' failReason is stored exactly as passed, with no String.Empty default, so FailReason can
        ''' return Nothing; use HasFailReason to test it.
        ''' </summary>
        Public Sub New(ByVal result As OperationResult, ByVal model As Model, ByVal isMainModel As Boolean, ByVal failReason As String, ByVal innerException As Exception)
            _result = result
            _model = model
            _isMainModel = isMainModel
            _failReason = failReason
            _innerException = innerException
        End Sub

        Public Sub New(ByVal result As OperationResult, ByVal model As Model, ByVal isMainModel As Boolean, ByVal failReason As String)
            ' Delegates to the full constructor with Nothing as the exception, so
            ' HasInnerException is False.
            Me.New(result, model, isMainModel, failReason, Nothing)
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Result As OperationResult
            Get
                Return _result
            End Get
        End Property

        Public ReadOnly Property Model As Model
            Get
                Return _model
            End Get
        End Property

        Public ReadOnly Property IsMainModel As Boolean
            Get
                Return _isMainModel
            End Get
        End Property

        Public ReadOnly Property FailReason As String
            Get
                Return _failReason
            End Get
        End Property

        Public ReadOnly Property InnerException As Exception
            Get
                Return _innerException
            End Get
        End Property

        Public ReadOnly Property HasFailReason As Boolean
            Get
                Return Not String.IsNullOrEmpty(_failReason)
            End Get
        End Property

        Public ReadOnly Property HasInnerException As Boolean
            Get
                Return Not _innerException Is Nothing
            End Get
        End Property

#End Region

#Region "Public Interface"

        ''' <summary>
        ''' The newline goes between the two parts only when both exist. For example, reason "Bad
        ''' header" plus an exception gives "Bad header", a newline, then the exception message,
        ''' while neither gives an empty string.
        ''' </summary>
        Public Function GetFailMessage() As String
            Dim msg As String = String.Empty

            If Me.HasFailReason Then
                msg = Me.FailReason
            End If

            If Me.HasInnerException Then
                If Me.HasFailReason Then
                    msg = msg & Environment.NewLine
                End If
                msg = msg & Me.InnerException.Message
            End If

            Return msg
        End Function

#End Region

    End Class

End Namespace
