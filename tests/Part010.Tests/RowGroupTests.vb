Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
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

    ' An actor taken off a row's reference geometry no longer lists that row among the rows
    ' referencing it (Model.GetRowsReferencingActor).
    <Fact>
    Public Sub ActorRemovedFromRowNoLongerListsTheRow()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim row As Row = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall")).Rows.Add()
        Dim actor As New ActorKey(7)

        Assert.True(row.ReferenceGeometry.AddActor(actor))
        Assert.Equal(1, model.GetRowsReferencingActor(actor).Count)
        Assert.True(row.ReferenceGeometry.RemoveActor(actor))

        Assert.Equal(0, model.GetRowsReferencingActor(actor).Count)
    End Sub

    ' A group property value is not moved onto an identity that has its own definition already:
    ' the call says so and the value stays where it was.
    <Fact>
    Public Sub PropertyValueStaysWhenTheNewIdentityIsDefinedAlready()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim group As RowGroupBase = model.Groups.Add("Zone 1", RowGroupType.Manual)
        Dim oldName = cube.Identities.Add("Ifc2x3Name", "Name")
        Dim newName = cube.Identities.Add("IfcName", "Name")
        group.GroupProperties.Add(oldName, ColumnType.String, AggregationType.Single)
        group.GroupProperties.Add(newName, ColumnType.String, AggregationType.Single)
        group.GroupProperties.TrySetValue(oldName, New StringValue("A"))

        Assert.False(group.GroupProperties.UpdateIdentityForPropertyValue(oldName, newName))
        Assert.Equal("A", group.GroupProperties(oldName).Value.ToString())
    End Sub

End Class

Public Class CellValueTests

    ' Intersecting a reference list that allows repeats keeps each common reference once, and
    ' lists that Equals calls equal (same references, other order) hash alike.
    <Fact>
    Public Sub ReferenceListIntersectAndHashFollowItsItems()
        Dim wall As New ReferenceValue(1, 1)
        Dim slab As New ReferenceValue(1, 2)
        Dim door As New ReferenceValue(1, 3)
        Dim list As New ReferenceValueList()
        list.Add(wall)
        list.Add(slab)
        list.Intersect({wall})
        Assert.Equal(1, list.Count)

        Dim first As New ReferenceValueList()
        Dim second As New ReferenceValueList()
        For Each item As ReferenceValue In {wall, slab, door}
            first.Add(item)
        Next
        For Each item As ReferenceValue In {slab, wall, door}
            second.Add(item)
        Next
        Assert.True(first.Equals(second))
        Assert.Equal(first.GetHashCode(), second.GetHashCode())
    End Sub

    ' Taking one reference off a unique reference list of more than 20 leaves the cell with a
    ' value, and the change event says so.
    <Fact>
    Public Sub RemovingFromALongUniqueReferenceListLeavesTheCellAvailable()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim spaces As Table = model.Tables.Add(cube.Identities.Add("IfcSpace", "Space"))
        spaces.AllowReferencedBy = True
        Dim walls As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim inSpaces As ColumnBase = walls.Columns.Add(cube.Identities.Add("Spaces", "Spaces"), ColumnType.Reference, AggregationType.List)
        inSpaces.ListType = ListType.UniqueList
        Dim list As New ReferenceValueList()
        For i As Integer = 1 To 22
            list.Add(New ReferenceValue(spaces.Key, spaces.Rows.Add().Key))
        Next
        Dim stored = CType(walls.Rows.Add().Cells.Add(inSpaces.Key, list).Value, ReferenceValueList)
        Dim status As CellStatus = CellStatus.Unknown
        AddHandler model.CellValueChanged, Sub(sender, e) status = e.NewStatus

        Assert.True(stored.Remove(list.First()))
        Assert.Equal(CellStatus.Available, status)
    End Sub

    ' A time of day keeps the milliseconds it is given and takes Z as its time zone.
    <Fact>
    Public Sub TimeOfDayKeepsMillisecondsAndTakesUtcZone()
        Dim time As New TimeOfDayValue("10:20:30")
        time.Milliseconds = 5
        time.TimeZone = "Z"

        Assert.Equal(5, time.Milliseconds)
        Assert.Equal("Z", time.TimeZone)
    End Sub

End Class
