Namespace Commands
	''' <summary>
	''' Holds several commands in one group, and always reports itself as undoable.
	''' </summary>
	Public Class ModelCommandGroup
		Inherits ModelCommandBase

#Region "Class Members"

		Private _undo As ModelCommandBase
		Private _commands As List(Of CommandBase)

#End Region

		Public ReadOnly Property Commands() As List(Of CommandBase)
			Get
				Return _commands
			End Get
		End Property

		Public Overrides ReadOnly Property IsUndoable() As [Boolean]
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property Undo() As CommandBase
			Get
				Return _undo
			End Get
		End Property
	End Class
End Namespace
