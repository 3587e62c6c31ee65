Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Xunit

Public Class ContainmentTests

    ' As part 017's flat layer ends: every table with a contained-by list gets the container's
    ' class and name (one container) or "Multiple containers" (several); its storey is found by climbing.
    <Fact>
    Public Sub ContainedByTypeAndNameComeFromTheContainer()
        ' Two storeys are set up: the first is named "Level 1" and the second has no Name cell.
        ' Two walls are set up: the first is contained by the first storey only, and the second by
        ' both storeys.
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        ' The spatial structure classification an IFC4 model carries, which the new columns join.
        cube.Classifications.Add("IFC4:IfcSpatialStructureElement", "IfcSpatialStructureElement", "", Identities.GetBelritroIdenitificationSource(model), True)
        Dim storeys As Table = model.Tables.Add(cube.Identities.Add("IFC4:IfcBuildingStorey", "IfcBuildingStorey"), 4)
        Dim name = storeys.Columns.Add(cube.Identities.Add("IFC4:IfcRoot.Name", "Name"), DataModel.Columns.ColumnType.String)
        Dim first As Row = storeys.Rows.Add()
        first.Cells.Add(name.Key, "Level 1")
        Dim second As Row = storeys.Rows.Add()
        Dim walls As Table = model.Tables.Add(cube.Identities.Add("IFC4:IfcWall", "IfcWall"), 4)
        Dim containedBy = walls.Columns.Add(Identities.GetIdentity("CoordinateIndex", model), DataModel.Columns.ColumnType.Reference, AggregationType.List)
        Dim rows As New List(Of Row)
        ' Each containers array becomes one wall row. Its reference list names each storey by the
        ' storey table's key and the row's key.
        For Each containers As Row() In {New Row() {first}, New Row() {first, second}}
            Dim list As New ReferenceValueList()
            For Each container As Row In containers
                list.Add(storeys.Key, container.Key)
            Next
            Dim wall As Row = walls.Rows.Add()
            wall.Cells.Add(containedBy.Key, list)
            rows.Add(wall)
        Next

        ' One call reads every wall's contained-by list and writes its containment type and name
        ' from it.
        ContainmentHelper.UpdateContainedByInformation(model)

        ' A single container gives that container table's name. Two or more give the fixed text
        ' "Multiple containers".
        Assert.Equal({"IfcBuildingStorey", "Multiple containers"}, rows.Select(Function(r) r.Helper.GetString(Identities.KEY_CONTAINEDBYTYPE)))
        ' The name is only checked for the single-container wall. It comes from the first storey's
        ' Name cell.
        Assert.Equal("Level 1", rows(0).Helper.GetString(Identities.KEY_CONTAINEDBYNAME))
        Dim storey As Row = Nothing
        ' The storey is found by following the wall's contained-by reference, and the result is
        ' the first storey row itself, not a copy.
        Assert.True(ContainmentHelper.TryGetBuildingStorey(rows(0), storey))
        Assert.Same(first, storey)
    End Sub

End Class
