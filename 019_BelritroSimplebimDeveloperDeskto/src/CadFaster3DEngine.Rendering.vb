' Rendering members of I3DComponent that forward to the WebStep window and CadFasterBridge. The
' grid and 2D geometry both build a material array from the appearance through ActorHelper and
' export at a zero offset. The grid goes through ExportActor2D with the document, and the geometry
' through ExportNodes2D. Rendering can be paused or resumed, and an offset is stored for each
' viewport.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports System.Windows.Forms
Imports WebStep

Partial Public Class CadFaster3DEngine
    Implements I3DComponent, WebStep.ICF_NotificationEvent, WebStep.ICF_Notification

    ''' <summary>
    ''' Indexed by viewport number, so an index outside the array's bounds throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private _renderingOffset() As Vector3


    Private Sub CreateGrid(actor2D As Actor2D, appearance2D As Appearance2D) Implements I3DComponent.CreateGrid

        Dim myMat = ActorHelper.GetMaterialFor2D(appearance2D)

        ' The zero offset means the grid ignores any value stored in _renderingOffset.
        CadFasterBridge.ExportActor2D(_wepstepWindow, _document, actor2D, myMat, New Vector3())


    End Sub

    Public Sub CreateGeometry2D(actor2D As Actor2D, appearance2D As Appearance2D) Implements I3DComponent.CreateGeometry2D
        Dim myMat() As Double = Nothing

        myMat = ActorHelper.GetMaterialFor2D(appearance2D)


        CadFasterBridge.ExportNodes2D(_wepstepWindow, actor2D, myMat, New Vector3)
    End Sub


    Private Sub DoNothing()

    End Sub

    Public Sub PauseRendering(ByVal value As Boolean) Implements I3DComponent.PauseRendering

        If value = True Then
            _wepstepWindow.pauseRendering()
        Else
            _wepstepWindow.continueRendering()
        End If
    End Sub

    Public Function getRenderedActors() As HashSet(Of ActorBase) Implements I3DComponent.getRenderedActors
        ' Returns the engine's own set by reference, so changes made by callers reach the engine.
        Return _actors
    End Function

    Public Sub SetRenderingOffset(ByVal viewport As Integer, ByVal offset As Vector3) Implements I3DComponent.SetRenderingOffset
        _renderingOffset(viewport) = offset
    End Sub

End Class
