' Carries the level of an undone command and the command that would redo it to event handlers.
Namespace Commands
  Public Class CommandUndoneEventArgs

    Friend Sub New(commandLevel As CommandLevel, redo As CommandBase)
      Level = commandLevel
      RedoCommand = redo
    End Sub

    Public ReadOnly Property Level As CommandLevel

    Public ReadOnly Property RedoCommand As CommandBase

  End Class
End Namespace
