Imports Belritro.Simplebim.Developer.Core.Authorization
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Core

' Members of DockFrame.Title that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

        ''' <summary>
        ''' Dispose releases these fields. The BuiltInFunctions property returns _builtInFunctions,
        ''' so it gives Nothing once Dispose has run.
        ''' </summary>
        Private _applicationFrame As ApplicationFrame
        Private _frameConfiguration As FrameConfiguration
        Private _builtInFunctions As BuiltInFunctions
        Private _frameStateTracker As FrameStateTracker

        Public Sub Dispose()
            ' Repeated calls return here, so helpers are disposed only once.
            If Me.IsDisposed Then
                Return
            End If
            ' Plain references are only set to Nothing. The session manager, cube state manager
            ' and built-in functions are disposed before being cleared, each behind a Nothing
            ' check so an absent helper is skipped.
            Me._applicationFrame = Nothing
            Me.ViewManager = Nothing
            Me.ToolManager = Nothing
            ' Clearing the loader makes the ModuleLoader property build a new one on its next
            ' access.
            Me._moduleLoader = Nothing
            If Me.SessionManager IsNot Nothing Then
                Me.SessionManager.Dispose()
                Me.SessionManager = Nothing
            End If
            If Me.CubeStateManager IsNot Nothing Then
                Me.CubeStateManager.Dispose()
                Me.CubeStateManager = Nothing
            End If
            Me._frameConfiguration = Nothing
            Me.ProjectManager = Nothing
            Me._frameStateTracker = Nothing
            If Me._builtInFunctions IsNot Nothing Then
                Me._builtInFunctions.Dispose()
                Me._builtInFunctions = Nothing
            End If
            ' Components are released last, after every helper reference has been cleared.
            Me.ReleaseComponents()
        End Sub

End Class
End Namespace
