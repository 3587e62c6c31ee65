Namespace Progress
    ''' <summary>ProgressStep represents a task that can be executed in the Progress application.</summary>
    <DebuggerDisplay("Name = {Name}, Time={TimeString}")>
    Public NotInheritable Class ProgressStep
        ' PUBLIC FIELDS
        Private ReadOnly _name As String
        ''' <summary> Gets the name of the task.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ' Time
        Private _time As TimeSpan

        ''' <summary>Gets the time used by that operation.</summary>
        Public ReadOnly Property Time As TimeSpan
            Get
                Return _time
            End Get
        End Property

        ''' <summary>Gets the time used by that operation in a formatted string.</summary>
        Public ReadOnly Property TimeString As String
            Get
                ' Also used by the DebuggerDisplay attribute, so the debugger calls this
                ' formatter.
                Return Application.TimespanToString(_time)
            End Get
        End Property

        ' Memory
        Private _memory As Long

        ''' <summary>Gets the memory used by that operation.</summary>
        Public ReadOnly Property Memory As Long
            Get
                Return _memory
            End Get
        End Property

        ' PUBLIC CONSTRUCTORS
        ''' <summary>Creates a new instance of ProgressStep.</summary>
        ''' <param name="name">Text that will be displayed when a task starts in the Progress application.</param>
        Public Sub New(name As String)
            ' The name is fixed here; time and memory stay at zero until the internal setters run.
            _name = name
        End Sub

        ' INTERNAL SETTERS
        Friend Sub SetTimeTaken(value As TimeSpan)
            _time = value
        End Sub

        Friend Sub SetMemoryUsed(value As Long)
            _memory = value
        End Sub

    End Class
End Namespace
