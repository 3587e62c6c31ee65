Imports Belritro.Simplebim.Developer.Desktop.Frame

Namespace Launcher
    Partial Friend Class DesktopApplication

        ' The accessors of the main frame and its built-in functions that the start-up code and the
        ' shared helpers (AttachDockFrame, GetMainFrameOf, InitializeBuiltInFunctions,
        ' GetApplicationState) call, written from those callers.
        Friend Function GetMainFrame() As DockFrame
            Return _mainFrame
        End Function

        Friend Sub SetMainFrame(ByVal frame As DockFrame)
            _mainFrame = frame
        End Sub

        Friend Function GetBuiltInFunctions() As BuiltInFunctions
            Return _builtInFunctions
        End Function

        Friend Sub SetBuiltInFunctions(ByVal functions As BuiltInFunctions)
            _builtInFunctions = functions
        End Sub

    End Class
End Namespace
