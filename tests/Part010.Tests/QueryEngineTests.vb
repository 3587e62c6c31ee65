Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Xunit

Public Class QueryEngineTests

    ' A row query limited to one table with a string item (as the command engine and the template
    ' engine build it) finds the rows whose cell matches.
    <Fact>
    Public Sub StringQueryFindsTheMatchingRowsOfTheTable()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim name = cube.Identities.Add("Name", "Name")
        Dim column As ColumnBase = table.Columns.Add(name, ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Wall 1")
        Dim wanted As Row = table.Rows.Add()
        wanted.Cells.Add(column.Key, "Wall 2")

        Dim query As New ModelRowQuery(model)
        query.AddQueryItem(New TableInstanceQueryItem(table))
        query.AddQueryItem(New StringValueQueryItem(name, StringOperator.Equal, True, {"Wall 2"}))
        Dim rows As RowCollection = Engine.Run(query)

        Assert.Equal(1, rows.Count)
        Assert.Same(wanted, rows.First())
    End Sub

    ' A negated string item keeps the rows that match none of its values, for the plain and the
    ' pattern operators alike.
    <Fact>
    Public Sub NegatedStringQueryFindsTheRowsThatMatchNoValue()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim name = cube.Identities.Add("Name", "Name")
        Dim column As ColumnBase = table.Columns.Add(name, ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Wall 1")
        table.Rows.Add().Cells.Add(column.Key, "Slab 2")
        Dim door As Row = table.Rows.Add()
        door.Cells.Add(column.Key, "Door 3")

        For Each item As StringValueQueryItem In {New StringValueQueryItem(name, StringOperator.NotEqual, True, {"Wall 1", "Slab 2"}),
                                                  New StringValueQueryItem(name, StringOperator.NotLike, True, {"Wall*", "Slab*"})}
            Dim query As New ModelRowQuery(model)
            query.AddQueryItem(New TableInstanceQueryItem(table))
            query.AddQueryItem(item)
            Assert.Same(door, Engine.Run(query).Single())
        Next
    End Sub

    ' A number item without column identities looks in the model's number columns.
    <Fact>
    Public Sub NumberQueryWithoutColumnFindsTheMatchingRow()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim column As ColumnBase = table.Columns.Add(cube.Identities.Add("Width", "Width"), ColumnType.Double, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, 0.2)
        Dim wanted As Row = table.Rows.Add()
        wanted.Cells.Add(column.Key, 0.3)

        Dim query As New ModelRowQuery(model)
        query.AddQueryItem(New DoubleValueQueryItem(NumericOperator.Equal, 0.3, Nothing, 0))

        Assert.Same(wanted, Engine.Run(query).Single())
    End Sub

    ' The string value table that a string column view's index keeps unlinks a cell whose text it
    ' registered, and Unregister answers True for it.
    <Fact>
    Public Sub StringValueTableUnregisterReportsTheUnlinkedCell()
        Dim cube As New Cube()
        Dim table As Table = cube.Models.Add().Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim column As ColumnBase = table.Columns.Add(cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        Dim row As Row = table.Rows.Add()
        row.Cells.Add(column.Key, "Wall 1")
        Dim cell As Cell = row.Cells("Name")
        Dim valueTableType As Type = GetType(Cube).Assembly.GetType("StringValueTables.StringValueTable", True)
        Dim valueTable As Object = Activator.CreateInstance(valueTableType, True)
        valueTableType.GetMethod("Register", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(valueTable, {cell, "Wall 1"})

        Assert.True(CBool(valueTableType.GetMethod("Unregister", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(valueTable, {cell})))
    End Sub

End Class
