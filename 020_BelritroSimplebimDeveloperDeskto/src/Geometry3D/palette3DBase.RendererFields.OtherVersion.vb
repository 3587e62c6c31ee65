' Turns left mouse button down and up into trigger events that carry no extra data, and starts a
' repeating pick timer only when the mouse mode is Viewer and the status is PickActor.
Imports JalroNia.Core.Primitives
Imports JalroNia.Core.Math
Imports JalroNia.Core.DataCube.Primitives
Imports JalroNia.Core.DataCube.Universals
Imports JalroNia.Core.DataCube.FragmentNamespace
Imports JalroNia.Core.Application.KernelClasses
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinTree
Imports JalroNia.Core.Libraries.DC

' Members of palette3DBase.RendererFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        Private Sub OnLeftMouseButtonDown()
            TriggerEvent(TriggerType.leftMouseButtonDown, 0, Nothing, String.Empty)
        End Sub

        ''' <summary>
        ''' Both guards must pass; any other mouse mode or status leaves PickTimer untouched.
        ''' </summary>
        Private Sub StartPickTimer()

            If ConfigurationObject.MouseModeType <> MouseModeType.Viewer Then
                Return
            End If

            If GetStatusType() <> StatusType.PickActor Then
                Return
            End If

            ' Each call that passes the guards builds a new timer with a 200 ms interval that
            ' keeps firing because AutoReset is True; SynchronizingObject = Me marshals its
            ' Elapsed events onto the control's thread.
            PickTimer = New System.Timers.Timer(200.0)
            PickTimer.AutoReset = True
            PickTimer.Start()
            PickTimer.SynchronizingObject = Me
        End Sub

        Private Sub OnLeftMouseButtonUp()
            TriggerEvent(TriggerType.leftMouseButtonUp, 0, Nothing, String.Empty)
        End Sub

End Class
End Namespace
