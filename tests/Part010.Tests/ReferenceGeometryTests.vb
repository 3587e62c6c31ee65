Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Xunit

Public Class ReferenceGeometryTests

    ' An actor made from triangles, with or without normals, is announced as added to the model
    ' that uses the geometry (linked as 021's SetReferenceGeometry3D does), as a mesh actor is.
    <Fact>
    Public Sub ActorAddedFromTrianglesIsAnnouncedToTheModel()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        model.ReferenceGeometry3D = CType(cube.ReferenceGeometries.Add(ReferenceGeometryType.Geometry3D, model.Units.LengthUnit, True), ReferenceGeometry3D)
        Dim added As New List(Of Actor3D)
        AddHandler model.Actor3DGeometryChanged,
            Sub(sender, e)
                If e.ChangeType = ActorChangeType.Added Then added.Add(e.Actor)
            End Sub
        Dim a As New Vertex3D(0, 0, 0), b As New Vertex3D(1, 0, 0), c As New Vertex3D(1, 1, 0)
        Dim an As New Vertex3DWithNormal(0, 0, 0, 0, 0, 1), bn As New Vertex3DWithNormal(1, 0, 0, 0, 0, 1), cn As New Vertex3DWithNormal(1, 1, 0, 0, 0, 1)

        Dim plain As Actor3D = model.ReferenceGeometry3D.Actors.Add({New Triangle3D(a, b, c)}, 1)
        Dim withNormals As Actor3D = model.ReferenceGeometry3D.Actors.Add({New Triangle3DWithNormals(an, bn, cn)}, 1)

        Assert.Equal({plain, withNormals}, added)
    End Sub

    ' A polyline read back from what AppendToBinaryStream wrote has the same type and points.
    <Fact>
    Public Sub PolylineReadsBackWhatItWrote()
        Dim line As New Polyline3D(New List(Of Point3D) From {New Point3D(1, 2, 3), New Point3D(4, 5, 6)}, Geometry.GeometryType.Polyline3D)
        Dim ms As New IO.MemoryStream()
        line.AppendToBinaryStream(New IO.BinaryWriter(ms))
        ms.Position = 0

        Dim back As New Polyline3D(New IO.BinaryReader(ms))

        Assert.Equal(Geometry.GeometryType.Polyline3D, back.Type)
        Assert.Equal(line.Points, back.Points)
    End Sub

End Class
