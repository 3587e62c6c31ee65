Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Xunit

Public Class SomeModelsStreamTests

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

End Class
