Namespace Progress
    ''' <summary>ProgressStartEventArgs contains information about a progress task to start.</summary>
    Public NotInheritable Class ProgressStartEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Fields are set only in the constructors, so an instance never changes after an event is
        ''' raised.
        ''' </summary>
        Private ReadOnly _message As String
        Private ReadOnly _taskSize As Integer
        Private ReadOnly _steps As ProgressStepCollection

        ''' <summary>Gets the message to display.</summary>
        Public ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property

        ''' <summary>Gets the total size of the task.</summary>
        Public ReadOnly Property TaskSize As Integer
            Get
                Return _taskSize
            End Get
        End Property

        ''' <summary>Gets the list of progress step names.</summary>
        Public ReadOnly Property Steps As ProgressStepCollection
            Get
                Return _steps
            End Get
        End Property

        ''' <summary>Creates a new instance of ProgressStartEventArgs class.</summary>
        ''' <param name="message">Message text</param>
        ''' <param name="taskSize">Leave zero or negative for infinite progress bar, or use positive integer defining how many steps will be taken before 100% is reached.</param>
        Public Sub New(message As String, taskSize As Integer)
            _message = message
            _taskSize = taskSize
            ' This constructor always supplies an empty collection, so Steps is not Nothing.
            _steps = New ProgressStepCollection()
        End Sub

        ''' <summary>Creates a new instance of ProgressStartEventArgs class.</summary>
        ''' <param name="message">Message text</param>
        ''' <param name="taskSize">Leave zero or negative for infinite progress bar, or use positive integer defining how many steps will be taken before 100% is reached.</param>
        ''' <param name="steps">Collection of steps that will follow.</param>
        Public Sub New(message As String, taskSize As Integer, steps As ProgressStepCollection)
            _message = message
            _taskSize = taskSize
            ' Stored as given rather than copied, so changes the caller makes to the collection
            ' afterwards show through Steps, and Nothing stays Nothing.
            _steps = steps
        End Sub
    End Class
End Namespace
