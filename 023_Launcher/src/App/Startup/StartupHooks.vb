Namespace App.Startup
    ''' <summary>
    ''' The hook that ComputerSetup.AppComputer calls as it is created; it does nothing.
    ''' </summary>
    Friend NotInheritable Class StartupHooks

        Private Sub New()
        End Sub

        Friend Shared Sub RunNoOp()
        End Sub

    End Class
End Namespace
