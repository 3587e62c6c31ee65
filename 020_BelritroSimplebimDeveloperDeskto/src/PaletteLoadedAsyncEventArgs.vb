' Reports the outcome of loading a palette asynchronously as an OperationResult, a message and an
' optional exception. All three are fixed at construction and returned unchanged by read-only
' getters.
Imports Belritro.Simplebim.Developer.Core

Public Class PaletteLoadedAsyncEventArgs
  Inherits EventArgs

  Private _result As Core.OperationResult
  Private _message As String
  Private _innerException As Exception

#Region "Properties"

  Public ReadOnly Property Result As Core.OperationResult
    Get
      Return Me._result
    End Get
  End Property

  Public ReadOnly Property Message As String
    Get
      Return Me._message
    End Get
  End Property

  Public ReadOnly Property InnerException As Exception
    Get
      Return Me._innerException
    End Get
  End Property

#End Region

#Region "Initialization"
  ''' <summary>
  ''' Use this when there is no exception; InnerException then reads Nothing.
  ''' </summary>
  Public Sub New(ByVal result As Core.OperationResult, ByVal message As String)
    Me._result = result
    Me._message = message
    Me._innerException = Nothing
  End Sub

  ''' <summary>
  ''' The exception is stored as given, so passing Nothing matches the two-argument form.
  ''' </summary>
  Public Sub New(ByVal result As Core.OperationResult, ByVal message As String, ByVal innerException As Exception)
    Me._result = result
    Me._message = message
    Me._innerException = innerException
  End Sub
#End Region

End Class
