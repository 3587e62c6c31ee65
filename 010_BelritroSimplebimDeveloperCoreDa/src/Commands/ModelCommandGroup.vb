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

		''' <summary>
		''' The group is built as the undo of undo, so undoing the group does undo again.
		''' </summary>
		Public Sub New(undo As ModelCommandBase)
			_undo = undo
			_commands = New List(Of CommandBase)
		End Sub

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
