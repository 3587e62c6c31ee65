Namespace Progress

    ''' <summary>
    ''' Provides data for an event that exposes a progress percentage.</summary>
    Public NotInheritable Class ProgressForwardedEventArgs
        Inherits EventArgs

        Private ReadOnly _amount As Integer

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ProgressForwardedEventArgs"/> class.</summary>
        ''' <param name="amount">The progress percentage.</param>
        Public Sub New(ByVal amount As Integer)
            MyBase.New()

            ' The amount is neither checked nor clamped, so handlers get any value passed,
            ' including values below 0 or above 100.
            _amount = amount
        End Sub

        ''' <summary>
        ''' Gets the progress percentage.</summary>
        Public ReadOnly Property Amount As Integer
            Get
                Return _amount
            End Get
        End Property

    End Class

End Namespace
