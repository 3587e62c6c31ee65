Imports Belritro.Simplebim.Developer.Core.DataCube.Commands

Namespace Framework.Commands.CommandsManagement

    ''' <summary>
    ''' Written for the build from its one caller, CommandBase.New: the registry every command
    ''' enters when it is made. Nothing in the repository reads it; it holds the commands weakly,
    ''' so it keeps none of them alive.
    ''' </summary>
    Friend NotInheritable Class CommandsManager

        Private Shared ReadOnly _commands As New System.Runtime.CompilerServices.ConditionalWeakTable(Of CommandBase, Object)

        Friend Shared Sub AddNewCommand(command As CommandBase)
            _commands.GetValue(command, Function(c) Nothing)
        End Sub

    End Class

End Namespace
