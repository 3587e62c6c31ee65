' Bundles a command level with the command that undoes a finished action; both values are set once
' by the constructor and exposed only through read-only properties.
Namespace Commands

    ''' <summary>
    ''' Argumentum przekazywane do undoableCommandDone
    ''' </summary>
    Public Class UndoableCommandDoneEventArgs

        Private m_level As CommandLevel
        Private m_undoCommand As CommandBase

        ''' <summary>
        ''' Only code in this assembly can create instances; neither argument is checked, so
        ''' UndoCommand returns whatever was passed, including Nothing.
        ''' </summary>
        Friend Sub New(ByVal level As CommandLevel, ByVal undoCommand As CommandBase)
            Me.m_undoCommand = undoCommand

            Me.m_level = level
        End Sub

        Public ReadOnly Property Level() As CommandLevel
            Get
                Return Me.m_level
            End Get
        End Property


        Public ReadOnly Property UndoCommand() As CommandBase
            Get
                Return Me.m_undoCommand
            End Get
        End Property

    End Class


End Namespace
