Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Xunit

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
                Assert.Equal("Wall 1", loadedTable.Rows.First().Cells(loadedTable.Columns.First()).Value.ToString())
            End Using
        Finally
            File.Delete(fileName)
        End Try
    End Sub

End Class
