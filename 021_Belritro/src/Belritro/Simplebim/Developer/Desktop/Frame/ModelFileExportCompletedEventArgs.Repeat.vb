' Carries the outcome of a model file export to event handlers: an OperationResult, the exported
' file's FileInfo, and optional failure text and an exception. Each constructor overload sets the
' fields once, and they are exposed only through read-only properties, so an instance does not
' change after it is built. GetFailMessage uses HasFailReason and HasInnerException to join
' whichever failure details are present into one string.
Imports System.IO
Imports Belritro.simplebim.Developer.Core

Namespace Belritro.simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Event arguments for a completed model file export
    ''' </summary>
    Public Class ModelFileExportCompletedEventArgs
        Inherits EventArgs

#Region "Members"

        Private _result As OperationResult
        ''' <summary>
        ''' Constructors without a failReason parameter set this to String.Empty, but a caller can
        ''' still pass Nothing; HasFailReason uses IsNullOrEmpty, so it treats both values as no
        ''' reason.
        ''' </summary>
        Private _failReason As String
        Private _innerException As Exception
        ''' <summary>
        ''' The overloads with no FileInfo parameter leave this at Nothing, so ExportFileInfo can
        ''' return Nothing and handlers must check it.
        ''' </summary>
        Private _exportFileInfo As FileInfo

#End Region

#Region "Constructors"

        Public Sub New(ByVal result As OperationResult, ByVal exportFileInfo As FileInfo)
            _result = result
            _exportFileInfo = exportFileInfo
            _failReason = String.Empty
            _innerException = Nothing
        End Sub

        Public Sub New(ByVal result As OperationResult, ByVal innerException As Exception, ByVal _exportFileInfo As FileInfo)
            _result = result
            _innerException = innerException
            ' The parameter has the same name as the field, so Me. is needed to reach the field;
            ' without it the line would assign the parameter to itself and the field would stay
            ' Nothing.
            Me._exportFileInfo = _exportFileInfo
            _failReason = String.Empty
        End Sub

        Public Sub New(ByVal result As OperationResult, ByVal failReason As String, ByVal innerException As Exception, ByVal exportFileInfo As FileInfo)
            _result = result
            _failReason = failReason
            _innerException = innerException
            _exportFileInfo = exportFileInfo
        End Sub

        Public Sub New(ByVal result As OperationResult, ByVal failReason As String, ByVal exportFileInfo As FileInfo)
            _result = result
            _failReason = failReason
            _exportFileInfo = exportFileInfo
            _innerException = Nothing
        End Sub

        Public Sub New(ByVal result As OperationResult, ByVal failReason As String, ByVal innerException As Exception)
            _result = result
            _failReason = failReason
            _innerException = innerException
        End Sub

        Public Sub New(ByVal result As OperationResult, ByVal failReason As String)
            _result = result
            _failReason = failReason
            _innerException = Nothing
        End Sub

        Public Sub New(ByVal result As OperationResult)
            _result = result
            _failReason = String.Empty
            _innerException = Nothing
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property ExportFileInfo As FileInfo
            Get
                Return _exportFileInfo
            End Get
        End Property

        Public ReadOnly Property Result As OperationResult
            Get
                Return _result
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
        ''' Builds the message from whatever is present. For example, fail reason "Disk full" and an
        ''' exception with message "Access denied" give "Disk full", a newline, then "Access
        ''' denied". The newline is added only when both parts exist, so an exception alone gives
        ''' just its message, and having neither gives an empty string.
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
