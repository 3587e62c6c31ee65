Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Xunit

' Cubes, tables and rows take their keys from shared counters: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Ifc4LibraryTests

    Private Shared Function NewModel() As Model
        ' The host hands the application version in at start; the table builders record it.
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Return New Cube().Models.Add()
    End Function

    ' The library's steps in the order the upgrade layer (CubeLayerUpgradeIfc2x3ModelToIfc4.Process)
    ' and then the importer (015 DataCubeAccessors.MergeInverseAttributes) call them, each as far as
    ' the hidden ids let it run. Left out, where a key names no table or classification:
    ' - Classifications.AddInheritanceHierarchyClassification: 238 classes (hidden ids) are added,
    '   then Classifications.InheritanceTree.vb:367 model.Tables(467572), a bare id, finds no table;
    ' - Classifications.AddModelHierarchyClassification: 61 classifications are added, then
    '   ClassificationsIfcAssets.vb:125 model.Tables("Door"): no table holds that identity;
    ' - Jump.AddJumpColumns: IfcLib.vb:109 reads part 1 of GetRelAttributeDictionary's keys, whose
    '   text (the r_ names) holds no "|";
    ' - Jump.AddOpeningAndFillingsBelritroIdentities: IfcLib.vb:227-239 looks the relation tables up
    '   as "IFC4_REL_VOIDS_ELEMENT", "IFC4_REL_FILLS_ELEMENT" and "IFCSPATIALSTRUCTUREELEMENT", names
    '   no table AddTables makes ("IFC4:Ifc..."), so it tags no column;
    ' - Identities.AddBelritroIdentitiesToIfcTables: the classification tables get theirs, then
    '   Identities.BelritroIdentities.vb:53 model.Tables(Constants.IfcTableIds.IfcRelations) is Nothing;
    ' - Tables.AddInverseAttributesToTables (and so MergeIfc2x3InverseColumns): the first inverse,
    '   IfcObject.IsDefinedBy, points at IfcRelDefines.RelatedObjects; IfcRelDefines has no
    '   inheritance class (hidden ids) and no IFC4 table, so 010 refuses the column (no table identity).
    ' AddTables: a table per entity of the dictionary, the application version in the model's
    ' metadata, and each entity's declared attributes as columns under their identities: the forward
    ' end of an inverse (which AddInverseColumn looks up) a reference list, others text; the entity's
    ' inverse attributes are left to AddInverseAttributesToTables.
    <Fact>
    Public Sub TablesAreAddedForEveryIfc4EntityWithTheirAttributeColumns()
        Dim model As Model = NewModel()

        Dim tableTypes = Tables.GetTableTypeDictionary(TableType.FullAccess, False)
        Dim added = Tables.AddTables(model, tableTypes, False)

        Assert.Equal(TableType.FullAccess, tableTypes("IfcWall"))
        Assert.Same(added("IfcWall"), model.Tables(EntityKeys.IfcWall))
        Assert.True(model.Metadata.Contains(Tables_Metadata.FILE_APPLICATION_VERSION))

        Dim relatedElements = added("IfcRelContainedInSpatialStructure").Columns(AttributeKeys.RelatedElements_of_IfcRelContainedInSpatialStructure)
        Assert.Equal(DataModel.Columns.ColumnType.Reference, relatedElements.ColumnType)
        Assert.Equal(AggregationType.List, relatedElements.AggregationType)
        Assert.Same(relatedElements.SourceIdentity, model.Cube.Identities(Identities.GetAttributeIdentityKey("IfcRelContainedInSpatialStructure", "RelatedElements")))
        Assert.Equal(DataModel.Columns.ColumnType.String, added("IfcRoot").Columns(AttributeKeys.GlobalId_of_IfcRoot).ColumnType)
        Assert.False(added("IfcElement").Columns.Contains(AttributeKeys.ContainedInStructure_of_IfcElement))
    End Sub

    <Fact>
    Public Sub WrapperWritesANewRowAndReadsItBack()
        Dim model As Model = NewModel()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)

        Dim wall As New Models.Ifc4.IfcWall(model)
        wall.PredefinedType = "SHEAR"

        Dim again As Models.Ifc4.Ifc4Base = Models.Ifc4.Factory.GetWrapper(wall.Row)
        Assert.IsType(Of Models.Ifc4.IfcWall)(again)
        Assert.Equal("SHEAR", DirectCast(again, Models.Ifc4.IfcWall).PredefinedType)
        Assert.Equal(1, model.Tables(EntityKeys.IfcWall).Rows.Count)
    End Sub

    ' Assigning Nothing to an optional reference clears it.
    <Fact>
    Public Sub OptionalReferencesAreClearedWithNothing()
        Dim model As Model = NewModel()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)

        Dim task As New Models.Ifc4.IfcTask(model)
        task.TaskTime = Nothing
        Assert.Null(task.TaskTime)

        Dim placement As New Models.Ifc4.IfcLocalPlacement(model)
        placement.PlacementRelTo = Nothing
        Assert.Null(placement.PlacementRelTo)
    End Sub

    ' A material association reads its material from its own RelatingMaterial column: none set, none read.
    <Fact>
    Public Sub MaterialAssociationReadsItsRelatingMaterialColumn()
        Dim model As Model = NewModel()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)

        Assert.Null(New Models.Ifc4.IfcRelAssociatesMaterial(model).RelatingMaterial)
    End Sub

    ' A new window standard case goes into the table AddTables makes for that entity.
    <Fact>
    Public Sub NewWindowStandardCaseIsAddedToItsEntityTable()
        Dim model As Model = NewModel()
        Dim tableTypes = Tables.GetTableTypeDictionary(TableType.FullAccess, False)
        tableTypes.Add("IfcWindowStandardCase", TableType.FullAccess)
        Dim added = Tables.AddTables(model, tableTypes, False)

        Assert.Same(added("IfcWindowStandardCase"), New Models.Ifc4.IfcWindowStandardCase(model).Table)
    End Sub

    ' A new currency relationship keeps its rate date; its optional rate, never set, reads as Nothing.
    <Fact>
    Public Sub CurrencyRelationshipReadsItsOwnColumns()
        Dim model As Model = NewModel()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)

        Dim relation As New Models.Ifc4.IfcCurrencyRelationship(model)
        relation.RateDateTime = "2024-05-01T00:00:00"

        Assert.Equal("2024-05-01T00:00:00", relation.RateDateTime)
        Assert.Null(relation.ExchangeRate)
    End Sub

    ' The natural-language layer names an attribute column by splitting its IFC name into words.
    <Fact>
    Public Sub NaturalLanguageNameSplitsATwoLetterFirstWord()
        Dim cube As Cube = NewModel().Cube

        Assert.Equal("Is milestone", Identities.GetNaturalLanguageAttributeIdentity("IfcTask", "IsMilestone", cube).Name)
        Assert.Equal("Is defined by", Identities.GetNaturalLanguageAttributeIdentity("IfcObject", "IsDefinedBy", cube).Name)
    End Sub

End Class
