Namespace Progress

    ''' <summary>
    ''' Provides data for an event that exposes some information about a current progress.</summary>
    Public Class ProgressInfoEventArgs
        Inherits EventArgs

        Private ReadOnly _info As String

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ProgressInfoEventArgs"/> class.</summary>
        ''' <param name="info">The information for the progress process.</param>
        Public Sub New(ByVal info As String)
            MyBase.New()

            ' The text is kept without a null check, so Info can be Nothing. This class, unlike
            ' ProgressForwardedEventArgs, can be inherited.
            _info = info
        End Sub

        ''' <summary>
        ''' Gets the information for the progress process.</summary>
        Public ReadOnly Property Info As String
            Get
                Return _info
            End Get
        End Property

    End Class

End Namespace
