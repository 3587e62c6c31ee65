Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Xunit

' Part 012's table builders, in the order the IFC2x3 importer (part 025) calls them on a new model.
Public Class Ifc2x3LibraryTests

    Private Shared Function NewModelWithTables(ByRef added As Dictionary(Of String, Table)) As Model
        Dim model As Model = New Cube().Models.Add()
        added = Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess))
        Return model
    End Function

    <Fact>
    Public Sub AddTablesMakesATableForEachEntityAndTheMasterTable()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewModelWithTables(added)

        Assert.Same(added("IfcWall"), model.Tables(Identities.GetEntityIdentityKey("IfcWall")))
        Assert.Equal(added.Count, model.Tables.Count)
        Assert.Equal(13, added("Table").Columns.Count)
    End Sub

    <Fact>
    Public Sub AddGeometryInliningColumnsGivesIfcProductItsRepresentationColumn()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewModelWithTables(added)

        Tables.AddGeometryInliningColumns(model)

        Assert.Equal(1, added("IfcProduct").Columns.Count)
    End Sub

End Class
