Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Infragistics.Win.FormattedLinkLabel
Imports Xunit

Public Class Palette3DTests

    ''' <summary>The 3D palette base with nothing of its own.</summary>
    Private Class PlainPalette
        Inherits palette3DBase

        Protected Overrides ReadOnly Property InternalInstanceGUID As Guid
            Get
                Return Guid.Empty
            End Get
        End Property

        Protected Overrides Sub notifyDragAndDropLanded(DragAndDropWrapperGuid As Guid, content As DragDropContentType)
        End Sub

        Protected Overrides Sub CreateDefaultPaletteConfigurations()
        End Sub

        ''' <summary>Gives the palette its engine and a model in metres.</summary>
        Public Sub Attach(engine As I3DComponent, model As DataModel.Model)
            Engine3D = engine
            Me.Model = model
        End Sub
    End Class

    ''' <summary>
    ''' An engine that renders nothing and reads back, for any viewport, the identity camera with
    ''' the field of view it is given.
    ''' </summary>
    Private Class CameraEngine
        Inherits RealProxy

        Private ReadOnly _fov As Double

        Public Sub New(fov As Double)
            MyBase.New(GetType(I3DComponent))
            _fov = fov
        End Sub

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim [call] = CType(msg, IMethodCallMessage)
            Dim args = [call].Args
            Dim result As Object = Nothing
            If [call].MethodName = "TryGetCamera" Then
                args(1) = _fov
                args(5) = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
                result = True
            End If
            Return New ReturnMessage(result, args, args.Length, [call].LogicalCallContext, [call])
        End Function
    End Class

    ' Reading the camera of a viewport gives the field of view the engine reports.
    <Fact>
    Public Sub CameraReadBackKeepsTheEnginesFieldOfView()
        Dim model As DataModel.Model = New Cube().Models.Add()
        model.Units.LengthUnit = New LengthUnit(DimensionalUnitName.Metre)
        Using palette As New PlainPalette()
            palette.Attach(CType(New CameraEngine(30).GetTransparentProxy(), I3DComponent), model)
            Dim buckets As New BucketManager(Nothing, 1, False, False, False)
            buckets.AddNextBucket(Nothing)
            GetType(palette3DBase).GetField("bucketManager", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(palette, buckets)
            Dim camera As Camera3D = Nothing

            Assert.True(palette.TryGetCamera(0, camera))
            Assert.Equal(30.0, camera.FOV)
        End Using
    End Sub

    ' The Line6 layout puts its six sixth-wide panels side by side in three columns over the right
    ' half, in both rows.
    <Fact>
    Public Sub Line6PanelsFillTheRightHalfInThreeColumns()
        Using palette As New PlainPalette()
            Dim panels As New Dictionary(Of Integer, UltraFormattedLinkLabel)
            For index As Integer = 0 To 6
                panels.Add(index, New UltraFormattedLinkLabel())
            Next
            GetType(palette3DBase).GetField("CubePanels", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(palette, panels)

            GetType(palette3DBase).GetMethod("DrawLine6", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(palette, {1200, 600})

            Assert.Equal({600, 800, 1000, 600, 800, 1000}, Enumerable.Range(1, 6).Select(Function(i) panels(i).Left))
            Assert.Equal({300, 300, 300, 600, 600, 600}, Enumerable.Range(1, 6).Select(Function(i) panels(i).Top))
        End Using
    End Sub

End Class
