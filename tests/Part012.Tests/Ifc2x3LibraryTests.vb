Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Xunit

Public Class Ifc2x3LibraryTests

    ''' <summary>A model with the IFC2x3 tables, built as the IFC2x3 importer (025) starts an import.</summary>
    Private Shared Function NewIfc2x3Model(ByRef added As Dictionary(Of String, Table)) As Model
        Dim model As Model = New Cube().Models.Add()
        Dim tableTypes = Tables.GetTableTypeDictionary(TableType.FullAccess)
        added = Tables.AddTables(model, tableTypes)
        Return model
    End Function

    ' The importer's first step: one table per IFC2x3 entity, found under the entity's identity key,
    ' plus the master table "Table" with the shared attribute columns.
    <Fact>
    Public Sub TablesAreAddedForEveryIfc2x3EntityAndTheMasterTable()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewIfc2x3Model(added)

        Assert.Same(added("IfcWall"), model.Tables(Identities.GetEntityIdentityKey("IfcWall")))
        Assert.Same(added("IfcWall"), model.Tables(EntityKeys.IfcWall))
        Assert.Equal(TableType.FullAccess, added("IfcWall").TableType)
        Dim master As Table = added("Table")
        Assert.Equal(TableType.Master, master.TableType)
        Assert.True(master.Columns.Contains(DC.Identities.GetIdentity("GlobalId", model).Key))
    End Sub

    ' The importer's type hierarchy step: the IFC2x3 type classifications hang below the DC
    ' library's type hierarchy root.
    <Fact>
    Public Sub TypeHierarchyHangsBelowTheDcTypeHierarchyRoot()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewIfc2x3Model(added)

        Classifications.AddTypeHierarchyClassification(model)

        Dim root = model.Cube.Classifications.Item(DC.Classifications.GetTypeHierarchyRootKey())
        Assert.True(root.HasChildren)
        Assert.True(root.Children(0).HasChildren)
    End Sub

    ' The importer's geometry step (025 DataCubeImporter): the representation column goes on the
    ' IfcProduct table that AddTables made.
    <Fact>
    Public Sub GeometryInliningAddsTheRepresentationColumnToIfcProduct()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewIfc2x3Model(added)

        Tables.AddGeometryInliningColumns(model)

        Assert.True(added("IfcProduct").Columns.Contains(DC.Identities.GetIdentity("DC:Representation", model).Key))
    End Sub

End Class
