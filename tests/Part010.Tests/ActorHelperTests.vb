Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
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

    ' A triangle and two separate triangles beside it: the walk takes one loop as the outer
    ' boundary, and each of the two loops left over is an inner boundary of its own.
    <Fact>
    Public Sub EveryLoopLeftAfterTheOuterWalkIsAnInnerBoundary()
        Dim vertices As Double() = {
            0, 0, 0, 0, 0, 1, 10, 0, 0, 0, 0, 1, 0, 10, 0, 0, 0, 1,
            20, 0, 0, 0, 0, 1, 22, 0, 0, 0, 0, 1, 20, 2, 0, 0, 0, 1,
            30, 0, 0, 0, 0, 1, 32, 0, 0, 0, 0, 1, 30, 2, 0, 0, 0, 1}
        Dim triangles As Integer() = {0, 1, 2, 3, 4, 5, 6, 7, 8}
        Dim outer As List(Of Vertex3D) = Nothing
        Dim inner As List(Of List(Of Vertex3D)) = Nothing

        Call New ActorHelper().GetOuterAndInnerBoundariesFromTriangles(triangles, vertices, triangles.Length, outer, inner)

        Assert.Equal(2, inner.Count)
    End Sub

    ' Moving a face does not turn its normals.
    <Fact>
    Public Sub TranslatedFaceKeepsItsNormals()
        Dim face As New Face({0, 0, 0, 0, 0, 1, 10, 0, 0, 0, 0, 1, 0, 10, 0, 0, 0, 1}, True)
        Dim move As New Matrix4()
        move.Translate(5, 0, 0)
        Dim moved As Face = Nothing

        ActorHelper.GetTransformedFace(face, move, False, moved, 0.0)

        Assert.Equal(0.0, moved.OuterBoundaries(3), 9)
        Assert.Equal(1.0, moved.OuterBoundaries(5), 9)
    End Sub

    ' A square floor with a square hole, as a ring of triangles: the loop around the outside is
    ' the outer boundary and the hole is the inner one (the walk starts at the lowest edge).
    <Fact>
    Public Sub OuterBoundaryIsTheLoopAroundTheHole()
        Dim corners As Double()() = {
            New Double() {0, 0}, New Double() {10, 0}, New Double() {10, 10}, New Double() {0, 10},
            New Double() {3, 3}, New Double() {7, 3}, New Double() {7, 7}, New Double() {3, 7}}
        Dim vertices As New List(Of Double)
        For Each corner As Double() In corners
            vertices.AddRange({corner(0), corner(1), 0, 0, 0, 1})
        Next
        Dim triangles As Integer() = {0, 1, 5, 0, 5, 4, 1, 2, 6, 1, 6, 5, 2, 3, 7, 2, 7, 6, 3, 0, 4, 3, 4, 7}
        Dim outer As List(Of Vertex3D) = Nothing
        Dim inner As List(Of List(Of Vertex3D)) = Nothing

        Call New ActorHelper().GetOuterAndInnerBoundariesFromTriangles(triangles, vertices.ToArray(), triangles.Length, outer, inner)

        Assert.Contains(New Vertex3D(0, 0, 0), outer)
        Assert.Contains(New Vertex3D(3, 3, 0), inner(0))
    End Sub

    ' The holes 005's prism side extrudes: a face with normals gives each hole's 2D points and the
    ' running point count at the end of each hole.
    <Fact>
    Public Sub HolesOfAFaceWithNormalsGiveTheirPointCountsIn2D()
        Dim hole As Double() = {3, 3, 0, 0, 0, 1, 3, 7, 0, 0, 0, 1, 7, 7, 0, 0, 0, 1, 7, 3, 0, 0, 0, 1}
        Dim face As New Face({0, 0, 0, 0, 0, 1, 0, 10, 0, 0, 0, 1, 10, 10, 0, 0, 0, 1, 10, 0, 0, 0, 0, 1}, New List(Of Double()) From {hole, hole}, True)
        Dim points As Double() = Nothing
        Dim ends As Long() = Nothing

        Assert.True(face.TryGetInnerBoundariesArray2D(points, ends))

        Assert.Equal(16, points.Length)
        Assert.Equal({4L, 8L}, ends)
    End Sub

    ' A tetrahedron simplex whose newest point lies past the origin but off to one side does not
    ' hold the origin: like a triangle, it goes on from the face the origin lies beyond.
    <Fact>
    Public Sub TetrahedronBesideTheOriginDoesNotHoldIt()
        Dim a As New Vector3(5, 5, 1)
        Dim b As New Vector3(-1, -1, -1)
        Dim c As New Vector3(1, -1, -1)
        Dim d As New Vector3(0, 1, -1)
        Dim count As Integer = 3
        Dim dir As New Vector3()

        Assert.False(New ActorHelper().tetrahedron(a, b, c, d, count, dir))
    End Sub

    ' A named geometry (015's and 025's void-free copy) is kept beside the actor's own geometry,
    ' which stays as it was.
    <Fact>
    Public Sub NamedGeometryLeavesThePrimaryGeometry()
        Dim cube As New Cube()
        Dim geometry = CType(cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry3D, cube.Models.Add().Units.LengthUnit), ReferenceGeometry3D)
        Dim actor As Actor3D = geometry.Actors.Add(New Double() {0, 0, 0, 1, 0, 0, 1, 1, 0}, {0, 1, 2}, False)

        actor.AddNamedGeometry("3d viewer", New Double() {0, 0, 0, 1, 0, 0, 1, 1, 0, 0, 1, 0}, {0, 1, 2, 0, 2, 3}, 4, 2, False)

        Assert.True(actor.HasNamedGeometry("3d viewer"))
        Assert.Equal(1, actor.GetTriangles().Count)
    End Sub

    ' An actor moved to a new place is still found among the nodes by its new position, in 3D
    ' and in 2D (the node is filed under the hash of its new transformation).
    <Fact>
    Public Sub MovedActorNodeIsFoundByItsNewTransformation()
        Dim cube As New Cube()
        Dim unit = cube.Models.Add().Units.LengthUnit
        Dim geometry3D = CType(cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry3D, unit), ReferenceGeometry3D)
        Dim actor3D As Actor3D = geometry3D.Actors.Add(New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 5, 0, 0, 1})
        actor3D.TopNode.Transformation = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 7, 0, 1}
        Dim geometry2D = CType(cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry2D, unit), ReferenceGeometry2D)
        Dim actor2D As Actor2D = geometry2D.Actors.CreateActor()
        geometry2D.Actors.Add(actor2D)
        actor2D.SetTransformationMatrix(New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 7, 0, 1})
        Dim found3D As Geometry3DNodeBase = Nothing, found2D As Geometry2DNodeBase = Nothing

        Assert.True(geometry3D.Nodes.TryGetIdenticalNode(actor3D.TopNode, found3D))
        Assert.True(geometry2D.Nodes.TryGetIdenticalNode(actor2D.TopNode, found2D))
    End Sub

    ' Actors made at the same time on several threads each get a key of their own.
    ' (The clash needs threads that truly run together, so a single-core run cannot show it.)
    <Fact>
    Public Sub ActorsMadeTogetherGetDistinctKeys()
        Dim cube As New Cube()
        Dim geometry = CType(cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry3D, cube.Models.Add().Units.LengthUnit), ReferenceGeometry3D)
        Dim keys As New System.Collections.Concurrent.ConcurrentBag(Of Integer)

        System.Threading.Tasks.Parallel.For(0, 8,
            Sub(i)
                For j As Integer = 1 To 20000
                    keys.Add(geometry.Actors.CreateActor().Key.Value)
                Next
            End Sub)

        Assert.Equal(keys.Count, keys.Distinct().Count())
    End Sub

End Class
