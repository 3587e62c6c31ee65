Namespace AppHost
    ''' <summary>
    ''' The launcher's own My objects: the application that Sub Main runs (the renamed copy of the
    ''' compiler's My.MyApplication, with its Startup and UnhandledException handlers) and the
    ''' computer (the renamed My.MyComputer).
    ''' </summary>
    Friend Module MyServices
        Friend ReadOnly Application As New Launcher.DesktopApplication()
        Friend ReadOnly Computer As New ComputerSetup.AppComputer()
    End Module
End Namespace
