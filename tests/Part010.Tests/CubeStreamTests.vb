Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Xunit

' Cubes, tables and rows take their keys from shared counters: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CubeStreamTests

    ' A model's tables, columns, rows and cell values that Cube.GetStream writes come back when
    ' Cube.New opens the file (the model stream: Model.Serialize and Model's stream constructor).
    <Fact>
    Public Sub SavedCubeOpensWithItsTablesRowsAndValues()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cube")
        Dim saved As New Cube()
        Dim model As Model = saved.Models.Add()
        Dim table As Table = model.Tables.Add(saved.Identities.Add("IfcWall", "Wall"))
        Dim column As ColumnBase = table.Columns.Add(saved.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Wall 1")
        saved.GetStream(fileName).Dispose()

        Dim loadedTable As Table = Nothing
        Try
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim opened As New Cube(stream, Nothing)
                Assert.True(opened.Models.First().Tables.TryGetTable("IfcWall", loadedTable))
                Assert.Equal(1, loadedTable.Rows.Count)
                Assert.Equal("Wall 1", loadedTable.Rows.First().Cells("Name").Value.ToString())
            End Using
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    ' A second cube's file merged with Cube.MergeStream adds its model, with its table and values,
    ' beside the models already open.
    <Fact>
    Public Sub MergedCubeAddsItsModelWithTablesAndValues()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cube")
        Dim other As New Cube()
        Dim table As Table = other.Models.Add().Tables.Add(other.Identities.Add("IfcSlab", "Slab"))
        Dim column As ColumnBase = table.Columns.Add(other.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Slab 1")
        other.GetStream(fileName).Dispose()

        Dim open As New Cube()
        open.Models.Add().Tables.Add(open.Identities.Add("IfcWall", "Wall"))
        Dim merged As Table = Nothing
        Try
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                open.MergeStream(stream, Nothing, False, False, Nothing)
            End Using
        Finally
            File.Delete(fileName)
        End Try

        Assert.Equal(2, open.Models.Count)
        Assert.True(open.Models.Last().Tables.TryGetTable("IfcSlab", merged))
        Assert.Equal("Slab 1", merged.Rows.First().Cells(merged.Columns.First()).Value.ToString())
    End Sub

    ' Saving only some of a cube's models (021's "save selected models" calls GetStream(models))
    ' writes those models alone.
    <Fact>
    Public Sub SavingChosenModelsWritesOnlyThem()
        Dim saved As New Cube()
        saved.Models.Add().Tables.Add(saved.Identities.Add("IfcWall", "Wall"))
        Dim second As Model = saved.Models.Add()
        Dim table As Table = second.Tables.Add(saved.Identities.Add("IfcSlab", "Slab"))
        Dim column As ColumnBase = table.Columns.Add(saved.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Slab 1")

        Dim stream As FileStream = saved.GetStream(New ModelCollection({second}))
        Dim fileName As String = stream.Name
        stream.Dispose()
        Try
            Using again As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim opened As New Cube(again, Nothing)
                Dim loaded As Table = Nothing
                Assert.Equal(1, opened.Models.Count)
                Assert.True(opened.Models.First().Tables.TryGetTable("IfcSlab", loaded))
                Assert.Equal("Slab 1", loaded.Rows.First().Cells("Name").Value.ToString())
            End Using
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    ' Binary cell data (ChunkedByteArray) handed out as a stream copies back whole: Read stops at
    ' the written length, then reports the end with 0 and ReadByte with -1.
    <Fact>
    Public Sub BinaryDataStreamCopiesBackWhatWasWritten()
        Dim bytes As Byte() = Enumerable.Range(1, 10).Select(Function(i) CByte(i)).ToArray()
        Dim written As New Serialization.ChunkedMemoryStream(4)
        written.Write(bytes, 0, bytes.Length)
        Dim stream As Serialization.ChunkedMemoryStream = New Collections.ChunkedByteArray(written).GetStream()
        stream.Position = 0

        Dim copy As New MemoryStream()
        stream.CopyTo(copy)

        Assert.Equal(bytes, copy.ToArray())
        Assert.Equal(-1, stream.ReadByte())
    End Sub

    ' The check 021 makes before opening a file: a saved cube tells its version; a file that is no
    ' cube does not.
    <Fact>
    Public Sub SavedCubeTellsItsVersionAndOtherFilesDoNot()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cube")
        Dim version As String = Nothing
        Try
            Dim saved As New Cube()
            saved.Models.Add()
            saved.GetStream(fileName).Dispose()
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Assert.True(Cube.TryGetCubeVersionFromFileStream(stream, version))
            End Using
            Assert.Equal(Cube.CUBE_VERSION, version)

            File.WriteAllText(fileName, "no cube")
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Assert.False(Cube.TryGetCubeVersionFromFileStream(stream, version))
            End Using
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    ' A model's row groups (a manual group with a row, inside a container group, and a rule-based group
    ' with its rule) come back when the saved cube is opened.
    <Fact>
    Public Sub SavedCubeOpensWithItsRowGroups()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cube")
        Dim saved As New Cube()
        Dim model As Model = saved.Models.Add()
        Dim table As Table = model.Tables.Add(saved.Identities.Add("IfcWall", "Wall"))
        Dim name = saved.Identities.Add("Name", "Name")
        Dim column As ColumnBase = table.Columns.Add(name, ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Wall 1")
        Dim wall As Row = table.Rows.Add()
        wall.Cells.Add(column.Key, "Wall 2")
        Dim rule As New Query.ModelRowQuery(model)
        rule.AddQueryItem(New Query.TableInstanceQueryItem(table))
        rule.AddQueryItem(New Query.StringValueQueryItem(name, Query.StringOperator.Equal, True, {"Wall 2"}))
        CType(model.Groups.Add("Wall 2 rule", RowGroupType.RuleBased), RuleBasedRowGroup).Rule = rule
        Dim storey As RowGroupBase = model.Groups.Add("Storey 1", RowGroupType.Container)
        Dim walls As RowGroupBase = model.Groups.Add("Walls", RowGroupType.Manual)
        walls.ParentGroup = storey
        CType(walls, ManualRowGroup).AddRow(wall)
        saved.GetStream(fileName).Dispose()

        Try
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim opened As Model = New Cube(stream, Nothing).Models.First()
                Dim loaded As RowGroupBase = opened.Groups.GetGroupsByName("Walls").First()
                Assert.Equal("Storey 1", loaded.ParentGroup.Name)
                Assert.Equal(wall.KeyValue, CType(loaded, ManualRowGroup).Rows.First().KeyValue)
                Dim ruled As RowGroupBase = opened.Groups.GetGroupsByName("Wall 2 rule").First()
                Assert.Equal(wall.KeyValue, ruled.Rows.Single().KeyValue)
            End Using
        Finally
            File.Delete(fileName)
        End Try
    End Sub

End Class
