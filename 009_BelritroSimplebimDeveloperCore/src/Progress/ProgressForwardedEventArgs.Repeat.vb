Namespace Progress
''' <summary>
''' Provides datas about the new progress.
''' </summary>
Public NotInheritable Class ProgressForwardedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Set only by the constructor, so a handler always reads the amount the event was raised with.
    ''' </summary>
    Private m_Amount As Integer

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ProgressForwardedEventArgs"/> class.
    ''' </summary>
    ''' <param name="amount">The amount.</param>
    Public Sub New(amount As Integer)
        m_Amount = amount
    End Sub

    ''' <summary>
    ''' Gets the new progress amount.
    ''' </summary>
    Public ReadOnly Property Amount As Integer
        Get
            Return m_Amount
        End Get
    End Property
End Class

End Namespace
