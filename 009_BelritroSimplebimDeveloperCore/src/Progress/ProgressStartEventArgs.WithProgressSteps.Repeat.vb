' Carries the data for the start of a progress task: a message, a task size and a list of named
' steps, each of which can record a duration and a memory value. The steps are exposed read-only,
' and their values are set from within the assembly.
Namespace Progress
	Public NotInheritable Class ProgressStartEventArgs
		Inherits System.EventArgs

		Public Sub New(ByVal message As String, ByVal taskSize As Integer, ByVal steps As ProgressStepCollection)
			Me.TaskSize = taskSize
			Me.Message = message
			Me.Steps = steps
		End Sub

		''' <summary>
		''' Starts with an empty step list, so Steps is never Nothing on this path.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal taskSize As Integer)
			Me.New(message, taskSize, New ProgressStepCollection())
		End Sub

		Public ReadOnly Property Message As String
		Public ReadOnly Property TaskSize As Integer
		Public ReadOnly Property Steps As ProgressStepCollection
	End Class

	<System.Diagnostics.DebuggerDisplay("Name = {Name}, Time={TimeString}")>
	Public NotInheritable Class ProgressStep
		Private _name As String
		Private _time As TimeSpan
		Private _memory As Long

		Public Sub New(ByVal name As String)
			_name = name
		End Sub

		Public ReadOnly Property Name As String
			Get
				Return _name
			End Get
		End Property

		Public ReadOnly Property Time As TimeSpan
			Get
				Return _time
			End Get
		End Property

		''' <summary>
		''' Friend, so only code in this assembly can record a step's duration; callers outside only
		''' read it.
		''' </summary>
		Friend Sub SetTime(ByVal value As TimeSpan)
			_time = value
		End Sub

		''' <summary>
		''' Formatted text of the recorded duration, and the value the debugger display shows beside
		''' Name.
		''' </summary>
		Public ReadOnly Property TimeString As String
			Get
				Return Application.TimespanToString(_time)
			End Get
		End Property

		Public ReadOnly Property Memory As Long
			Get
				Return _memory
			End Get
		End Property

		''' <summary>
		''' Stores the memory figure for this step; it reads 0 until this is called.
		''' </summary>
		Friend Sub SetMemory(ByVal value As Long)
			_memory = value
		End Sub
	End Class

	Public NotInheritable Class ProgressStepCollection
		Inherits List(Of ProgressStep)

		Public Sub New()
		End Sub
	End Class
End Namespace
