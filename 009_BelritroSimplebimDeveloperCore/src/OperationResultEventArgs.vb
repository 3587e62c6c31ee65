''' <summary>
''' Provides data for an event that exposes an <see cref="OperationResultInfo"/> .</summary>
Public Class OperationResultEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The info is stored as given without a null check. Unlike the configuration item
    ''' arguments, any caller can create these.
    ''' </summary>
    Private ReadOnly _info As OperationResultInfo

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OperationResultEventArgs"/> class.</summary>
    ''' <param name="info">The <see cref="OperationResultInfo"/> .</param>
    Public Sub New(ByVal info As OperationResultInfo)
        MyBase.New()

        _info = info
    End Sub

    ''' <summary>
    ''' Gets the exposed <see cref="OperationResultInfo"/> .</summary>
    Public ReadOnly Property Info As OperationResultInfo
        Get
            Return _info
        End Get
    End Property

End Class
