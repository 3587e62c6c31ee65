Imports Belritro.Simplebim.Developer.Core.Authorization
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Core

' Members of DockFrame.11 that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

        Private Vu2FZIStxY As ApplicationFrame
        Private yA1FT2qmib As FrameConfiguration
        Private dlTFCo709f As BuiltInFunctions
        Private hLDFrx3seY As FrameStateTracker

        Public Sub Dispose()
            ' Repeated calls return here, so helpers are disposed only once.
            If Me.IsDisposed Then
                Return
            End If
            Me.Vu2FZIStxY = Nothing
            Me.ViewManager = Nothing
            Me.ToolManager = Nothing
            Me.GbMFNHN0WW = Nothing
            If Me.SessionManager IsNot Nothing Then
                Me.SessionManager.Dispose()
                Me.SessionManager = Nothing
            End If
            If Me.CubeStateManager IsNot Nothing Then
                Me.CubeStateManager.Dispose()
                Me.CubeStateManager = Nothing
            End If
            Me.yA1FT2qmib = Nothing
            Me.ProjectManager = Nothing
            Me.hLDFrx3seY = Nothing
            If Me.dlTFCo709f IsNot Nothing Then
                Me.dlTFCo709f.Dispose()
                Me.dlTFCo709f = Nothing
            End If
            Me.ReleaseComponents()
        End Sub

End Class
End Namespace
