Namespace Progress
''' <summary>
''' Provides data about the progress info.
''' </summary>
Public Class ProgressInfoEventArgs
    Inherits EventArgs

    Private m_Info As String

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ProgressInfoEventArgs"/> class.
    ''' </summary>
    ''' <param name="info">The info.</param>
    Public Sub New(info As String)
        ' Stored as given, so Info may be null or empty; handlers should check before showing it.
        m_Info = info
    End Sub

    ''' <summary>
    ''' Gets the info.
    ''' </summary>
    Public ReadOnly Property Info As String
        Get
            Return m_Info
        End Get
    End Property
End Class
End Namespace
