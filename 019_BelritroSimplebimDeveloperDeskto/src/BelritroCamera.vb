' Keeps one saved camera state per navigation mode and puts it back onto a viewport. SetCamera
' stores the fly-mode matrix or the orbit-mode matrix, zoom and rotation centre, depending on the
' flag. setCameraToPosition applies only the set chosen by its own flag.
Imports WebStep


Public Class BelritroCamera

    Public _viewMatrix As Double()
    Private _viewMatrixFly As Double()
    Private _zoomLevel As Double
    Private _rcX As Double
    Private _rcY As Double
    Private _rcZ As Double

    Public Sub setCameraToPosition(viewport As ICF_ViewPort, inFlyMode As Boolean)
        If inFlyMode Then
            viewport.setModelViewMatrix(_viewMatrixFly)

        Else
            viewport.setFixedRotationAxis(0.0, 0.0, -1.0)
            viewport.setViewZoomLevel(_zoomLevel)
            viewport.setModelViewMatrix(_viewMatrix)

            viewport.setRotationCenterPoint(_rcX, _rcY, _rcZ)
        End If

    End Sub

    Public Sub SetCamera(viewMatrix() As Double, viewMatrixFly() As Double, zoomLevel As Double, rcX As Double, rcY As Double, rcZ As Double, inFlyMode As Boolean)
        If inFlyMode Then
            ' Only the fly matrix is updated here, so the saved orbit state survives a switch to
            ' fly mode and back.
            _viewMatrixFly = viewMatrixFly
        Else
            _viewMatrix = viewMatrix
            _zoomLevel = zoomLevel
            _rcX = rcX
            _rcY = rcY
            _rcZ = rcZ
        End If
    End Sub
End Class
