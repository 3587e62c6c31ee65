Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Xunit

Public Class Geometry3DTests

    ' The 3D palette's undo history (a bucket's Rewinder): after two of three steps are undone, a
    ' new step ends the history there, so no redo is offered and none replays an abandoned step.
    <Fact>
    Public Sub NewStepAfterUndoEndsTheRedoHistory()
        Dim history As New Rewinder()
        For actor As Integer = 1 To 3
            history.add(New RewindItem(Nothing, New ActorKeyValueCollection({actor}), VisualizationType.doNothing))
        Next
        Assert.True(history.rewind())
        Assert.True(history.rewind())

        history.add(New RewindItem(Nothing, New ActorKeyValueCollection({4}), VisualizationType.doNothing))

        Assert.False(history.forwardAvailable())
        Assert.False(history.forward())
        Assert.True(history.rewindAvailable())
    End Sub

End Class
