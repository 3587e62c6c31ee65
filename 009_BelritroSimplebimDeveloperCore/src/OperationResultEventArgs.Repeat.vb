''' <summary>
''' Provides datas about the operations result
''' </summary>
Public Class OperationResultEventArgs
    Inherits EventArgs

    Private m_Info As OperationResultInfo

    ''' <summary>
    ''' Initializes a new instance of the <see cref="OperationResultEventArgs"/> class.
    ''' </summary>
    ''' <param name="info">The info.</param>
    Public Sub New(info As OperationResultInfo)
        ' Kept as given and may be null; Info returns it unchanged, so handlers should check
        ' before use.
        m_Info = info
    End Sub

    ''' <summary>
    ''' Gets the result info.
    ''' </summary>
    Public ReadOnly Property Info As OperationResultInfo
        Get
            Return m_Info
        End Get
    End Property
End Class
