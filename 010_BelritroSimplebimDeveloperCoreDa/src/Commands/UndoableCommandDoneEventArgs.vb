' Event data for a finished undoable command. It carries the command level and the command that
' reverses it, both fixed at construction.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Commands

    Public Class UndoableCommandDoneEventArgs

        ''' <summary>
        ''' Friend, so only code in this assembly can raise these events with new instances.
        ''' </summary>
        Friend Sub New(ByVal level As CommandLevel, ByVal undoCommand As CommandBase)

            Me.m_Level = level

            Me.m_UndoCommand = undoCommand

        End Sub

        Public ReadOnly Property Level As CommandLevel

            Get

                Return Me.m_Level

            End Get
        End Property

        Private ReadOnly m_Level As CommandLevel

        Public ReadOnly Property UndoCommand As CommandBase

            Get

                Return Me.m_UndoCommand

            End Get
        End Property

        Private ReadOnly m_UndoCommand As CommandBase

    End Class

End Namespace
