Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Xunit

' Part 012's table builders, in the order the IFC2x3 importer (part 025) calls them on a new model,
' each as far as the hidden strings let it run. Left out, where the stand-in text of a hidden string
' names no table or classification:
' - AddInheritanceHierarchyClassification: its 239 classifications are added, then
'   Classifications.InheritanceHierarchy.vb:613 AddClassificationToTable(GetString(22682), ...) finds no table;
' - AddModelHierarchyClassification: Classifications.ModelHierarchy.vb:28 runs its whole body only when the
'   hidden flag GetFlag(4) is set, which answers False;
' - AssignTypeHierarchyToInstanceTables: Classifications.GroupCategoryKeys.vb:21 model.Tables(GetString(104870)) is Nothing;
' - Inverse.AddInverseColumns: the first inverse column is added, then InverseAndJump.vb:173 adds
'   the classification DC.Classifications.GetClassificationIdentity(StringLib.GetString(340646)), Nothing;
' - Jump.AddJumpColumns: InverseAndJump.vb:282 reads key(1) of GetRelAttributeDictionary's
'   placeholder keys ("Key01"...), which hold no "|".
Public Class Ifc2x3LibraryTests

    Private Shared Function NewModelWithTables(ByRef added As Dictionary(Of String, Table)) As Model
        Dim model As Model = New Cube().Models.Add()
        added = Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess))
        Return model
    End Function

    ' A table per entity under its identity key, and the master table. Each entity's declared
    ' attributes are columns under their identities: the forward end of an inverse (which
    ' Inverse.AddInverseColumns points at) a reference list, others text; the entity's inverse
    ' attributes are left to Inverse.AddInverseColumns.
    <Fact>
    Public Sub AddTablesMakesATableForEachEntityWithItsAttributeColumns()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewModelWithTables(added)

        Assert.Same(added("IfcWall"), model.Tables(Identities.GetEntityIdentityKey("IfcWall")))
        Assert.Equal(added.Count, model.Tables.Count)
        Assert.Equal(13, added("Table").Columns.Count)

        Dim relatedElements As ColumnBase = added("IfcRelContainedInSpatialStructure").Columns(AttributeKeys.RelatedElements_of_IfcRelContainedInSpatialStructure)
        Assert.Equal(Columns.ColumnType.Reference, relatedElements.ColumnType)
        Assert.Equal(AggregationType.List, relatedElements.AggregationType)
        Assert.Equal(Columns.ColumnType.String, added("IfcRoot").Columns(AttributeKeys.GlobalId_of_IfcRoot).ColumnType)
        Assert.False(added("IfcElement").Columns.Contains(AttributeKeys.ContainedInStructure_of_IfcElement))
    End Sub

    <Fact>
    Public Sub AddGeometryInliningColumnsGivesIfcProductItsRepresentationColumn()
        Dim added As Dictionary(Of String, Table) = Nothing
        Dim model As Model = NewModelWithTables(added)

        Assert.False(added("IfcProduct").Columns.Contains("DC:Representation"))
        Tables.AddGeometryInliningColumns(model)

        Assert.True(added("IfcProduct").Columns.Contains("DC:Representation"))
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

    ' The importer's quantity columns: a quantity of the standard "BaseQuantities" set is
    ' described from the quantity table.
    <Fact>
    Public Sub BaseQuantityIdentityIsDescribedFromTheQuantityTable()
        Dim model As Model = New Cube().Models.Add()

        Dim width = Identities.GetFlatQuantityIdentity("IfcWindow", "BaseQuantities", "OverallWidth", "IfcQuantityLength", model)

        Assert.Equal("The overall width of the window.", width.Description)
    End Sub

End Class
