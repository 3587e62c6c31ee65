Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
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

    ' A 3D component that answers every call with its default result and records each call as
    ' "Name(arguments)".
    Private Class RecordingEngine
        Inherits RealProxy

        Public ReadOnly Calls As New List(Of String)

        Public Sub New()
            MyBase.New(GetType(I3DComponent))
        End Sub

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim [call] = DirectCast(msg, IMethodCallMessage)
            Calls.Add([call].MethodName & "(" & String.Join(",", [call].Args) & ")")
            Dim returnType = DirectCast([call].MethodBase, Reflection.MethodInfo).ReturnType
            Dim result As Object = If(returnType.IsValueType AndAlso returnType IsNot GetType(Void), Activator.CreateInstance(returnType), Nothing)
            Return New ReturnMessage(result, Nothing, 0, [call].LogicalCallContext, [call])
        End Function

        Public ReadOnly Property Component As I3DComponent
            Get
                Return DirectCast(GetTransparentProxy(), I3DComponent)
            End Get
        End Property
    End Class

    ' Hiding a bucket's measurements switches their line segments off and keeps them, so showing
    ' them again switches the same measurements back on.
    <Fact>
    Public Sub HiddenMeasurementsAreKeptAndShownAgain()
        Dim engine As New RecordingEngine()
        Dim bucket As New Bucket3D(Nothing, engine.Component, 0)
        Assert.True(bucket.AddMeasurement("m1"))
        bucket.ShowMeasurements()

        bucket.HideMeasurements(String.Empty)
        bucket.ShowMeasurements()

        Assert.Equal({"SetBucketLineSegmentsSceneModificator(True)", "SetBucketLineSegmentsSceneModificator(False)",
                      "SetBucketLineSegmentsSceneModificator(True)"}, engine.Calls)
    End Sub

    ' Making all objects opaque skips an object on the stage that has no stored colours and still
    ' restores the others.
    <Fact>
    Public Sub OpaqueAllSkipsObjectsWithoutColours()
        Dim engine As New RecordingEngine()
        Dim bucket As New Bucket3D(Nothing, engine.Component, 0)
        bucket.Included.Add(1)
        bucket.Included.Add(2)
        bucket.Colors.Add(2, New ActorMaterials(New Double() {0.5, 0.5, 0.5}))

        bucket.OpaqueAll()

        Assert.Equal({"setTransparency(2,1,False)"}, engine.Calls)
    End Sub

    ' Moving to the page of a bucket puts that bucket into a viewport of the page, in the normal
    ' layout (2 viewports: bucket 7 is on page 3, viewport 1) and in the layout that keeps bucket 0
    ' in viewport 0 (3 viewports: bucket 7 is on page 3, viewport 1).
    <Theory>
    <InlineData(2, False)>
    <InlineData(3, True)>
    Public Sub RecalculatedPageShowsTheBucket(numberOfViewports As Integer, specialNumberOneBucket As Boolean)
        Dim manager As New BucketManager(Nothing, numberOfViewports, specialNumberOneBucket, True, False)
        Dim viewport As Integer

        Assert.True(manager.ReCalculatePage(7))

        Assert.True(manager.TryGetViewport(7, viewport))
        Assert.Equal(1, viewport)
        Assert.Equal(7, manager.GetBucketNumber(1))
    End Sub

    ' Clearing the selection gives a selected object its stored colours back.
    <Fact>
    Public Sub ClearingTheSelectionResetsStoredColours()
        Dim engine As New RecordingEngine()
        Dim bucket As New Bucket3D(Nothing, engine.Component, 0)
        Dim material As Double() = {0.5, 0.5, 0.5}
        bucket.Selected.Add(1)
        bucket.Colors.Add(1, New ActorMaterials(material))

        bucket.ClearSelection(False, True)

        Assert.Equal({"ResetColor(1," & material.ToString() & ",False)"}, engine.Calls)
        Assert.Empty(bucket.Selected)
    End Sub

End Class
