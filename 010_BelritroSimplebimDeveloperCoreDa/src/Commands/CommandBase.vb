' Abstract root of all commands: each reports whether it can be undone, its undo command and its
' level.
Namespace Commands
	Public MustInherit Class CommandBase

#Region "Properties"

		Public MustOverride ReadOnly Property IsUndoable As Boolean

		Public MustOverride ReadOnly Property Undo As CommandBase

		Public MustOverride ReadOnly Property Level As CommandLevel

#End Region

		Protected Sub New()
			' Runs before any subclass constructor body, so the manager receives each command
			' before its subclass fields are set.
			Framework.Commands.CommandsManagement.CommandsManager.AddNewCommand(Me)
		End Sub

	End Class
End Namespace
