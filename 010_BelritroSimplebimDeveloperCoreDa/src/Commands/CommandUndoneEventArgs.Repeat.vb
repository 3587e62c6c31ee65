' Event data for an undone command, giving read-only access to the command's level and to the
' command that can redo it.
Namespace Commands
    Public Class CommandUndoneEventArgs

        Private _level As CommandLevel
        Private _redoCommand As CommandBase

        ''' <summary>
        ''' Friend, so only this assembly creates these arguments.
        ''' </summary>
        Friend Sub New(level As CommandLevel, redoCommand As CommandBase)
            _level = level
            _redoCommand = redoCommand
        End Sub

        Public ReadOnly Property Level As CommandLevel
            Get
                Return _level
            End Get
        End Property

        Public ReadOnly Property RedoCommand As CommandBase
            Get
                Return _redoCommand
            End Get
        End Property
    End Class
End Namespace
