Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Xunit

Public Class RowGroupTests

    ' A group made by the model's group collection follows its classification's category: a
    ' category limited to one table takes that table's rows only.
    <Fact>
    Public Sub GroupTakesOnlyRowsOfItsCategorysTables()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim spaces As Table = model.Tables.Add(cube.Identities.Add("IfcSpace", "Space"))
        Dim walls As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim zone = cube.Classifications.Add("Zone", "Zone", "", False)
        model.GroupCategories.Add(zone).AddTableFilter(spaces)

        Dim group As ManualRowGroup = CType(model.Groups.Add("Zone 1", RowGroupType.Manual, zone), ManualRowGroup)

        Assert.True(group.AddRow(spaces.Rows.Add()))
        Assert.False(group.AddRow(walls.Rows.Add()))
        Assert.Equal(1, group.Rows.Count)
    End Sub

End Class
