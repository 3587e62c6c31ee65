Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Xunit

Public Class ActorHelperTests

    ' As 005's prism side cuts its surfaces out of a side face (clockwise faces in the XY plane):
    ' a square minus a smaller square inside it is one face with that hole.
    <Fact>
    Public Sub FaceMinusAFaceInsideItIsOneFaceWithAHole()
        Dim side As New Face({0, 0, 0, 0, 10, 0, 10, 10, 0, 10, 0, 0}, False)
        Dim surface As New Face({3, 3, 0, 3, 7, 0, 7, 7, 0, 7, 3, 0}, False)
        Dim faces As List(Of Face) = Nothing

        Assert.True(ActorHelper.TryBooleanOperation2DClipper(side, New List(Of Face) From {surface}, True, True, ActorHelper.BooleanOperationType.Difference, ActorHelper.BooleanOperationType.Union, faces))

        Assert.Equal(1, faces.Count)
        Assert.Equal(12, faces(0).OuterBoundaries.Length)
        Assert.Equal(1, faces(0).InnerBoundaries.Count)
    End Sub

End Class
