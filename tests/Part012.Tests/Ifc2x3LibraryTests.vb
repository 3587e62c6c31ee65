Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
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

    ' The importer's type hierarchy step: the IFC2x3 type classifications hang below the DC
    ' library's type hierarchy root.
    <Fact>
    Public Sub TypeHierarchyHangsBelowTheDcTypeHierarchyRoot()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewModelWithTables(added)

        Classifications.AddTypeHierarchyClassification(model)

        Dim root = model.Cube.Classifications.Item(DC.Classifications.GetTypeHierarchyRootKey())
        Assert.True(root.HasChildren)
        Assert.True(root.Children(0).HasChildren)
    End Sub

    ' The flat column layer (026) names a property column by its flat identity: asked again for the
    ' same property it gets the same identity, a column under it is recognised as flat, and the
    ' type-level identity is another one.
    <Fact>
    Public Sub FlatPropertyIdentityIsSharedAndMarksItsColumn()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewModelWithTables(added)

        Dim flat = Identities.GetFlatPropertySingleValueIdentity("IfcWall", "Pset_WallCommon", "FireRating", "IfcLabel", "String", model)
        Assert.Same(flat, Identities.GetFlatPropertySingleValueIdentity("IfcDoor", "Pset_WallCommon", "FireRating", "IfcLabel", "String", model))
        Assert.NotSame(flat, Identities.GetFlatPropertySingleValueIdentityForType("IfcWall", "Pset_WallCommon", "FireRating", "IfcLabel", "String", model))

        Dim column = added("IfcWall").Columns.Add(flat, DataModel.Columns.ColumnType.String)
        Assert.Same(flat, Identities.GetFlatIdentity(column))
    End Sub

End Class
