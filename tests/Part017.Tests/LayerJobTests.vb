Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Layers
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports System.Linq
Imports Xunit
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC

' The IFC4 layers run on a model whose tables part 013's table builders made, as after an import.
Public Class LayerJobTests

    Private Shared Function NewIfc4Model() As Model
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim model As Model = New Cube().Models.Add()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)
        Return model
    End Function

    ' Tables and attribute columns of the IFC4 classification get natural-language identities.
    <Fact>
    Public Sub NaturalLanguageLayerNamesIfc4TablesAndTheirColumns()
        Dim model As Model = NewIfc4Model()
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        model.Cube.Classifications.Add("Belritro.simplebim.Entity.Benchmark", "Benchmark", "", source)
        Dim ifc4 = model.Cube.Classifications.Add("IFC4", "IFC4", "", source)
        Dim wall As Table = model.Tables(EntityKeys.IfcWall)
        wall.Classifications.Add(ifc4)
        Dim column As ColumnBase = wall.Columns.Add(model.Cube.Identities.Add("Tag", "Tag"), DataModel.Columns.ColumnType.String)
        column.Classifications.Add(ifc4)
        Dim columnIdentities As Integer = column.Identities.Count

        Dim layer As New Belritro.simplebim.Developer.Core.Modules.IFC4Layers.IFCNaturalLanguageLayer()
        layer.Process(model)

        Assert.True(wall.Identities.Contains(Identities.GetNaturalLanguageEntityIdentity(wall.Name, model.Cube).Key))
        Assert.Equal(columnIdentities + 1, column.Identities.Count)
    End Sub

    ' A model with the Identifier table gets the basic object colours as 3D appearances of its cube;
    ' the layer runs in a layer stack of its own, as LayerLoader runs each layer.
    <Fact>
    Public Sub BasicObjectColorsLayerRegistersTheObjectColours()
        Dim model As Model = NewIfc4Model()
        model.Tables.Add(model.Cube.Identities.Add("Identifier", "Identifier"))

        Dim stack As New Layers.LayerStack()
        stack.Add(New IFCBasicObjectColorsLayer())
        stack.ApplyToOriginal(model)

        For Each name As String In {"Store", "Surface", "Line", "Families", "Space"}
            Assert.True(model.Cube.Appearances3D.ContainsKey(name), name)
        Next
    End Sub

    ' The flat layer, got from the module loader and run in a layer stack of its own as LayerLoader
    ' runs it, works on a model holding the type-object table: its attribute step gives the project
    ' the flat column of the model's first unit. It stops right after adding that column: the column's
    ' classification (FlatLayerNames' simplebimFlatUnitType) is one no library makes.
    <Fact>
    Public Sub FlatLayerGivesTheProjectItsUnitColumn()
        Dim model As Model = NewIfc4Model()
        Dim project As Table = model.Tables(EntityKeys.IfcProject)
        project.Rows.Add()
        Dim loader As New ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))

        Dim stack As New Layers.LayerStack()
        stack.Add(loader.GetLayer(New Guid("4C70D147-B719-4246-8A49-E9EF2D4283D8")))
        stack.ApplyToOriginal(model)

        Assert.True(project.Columns.Contains(Identities.GetFlatUnitIdentityKey(model.Units.First().UnitType)))
    End Sub

    ' A storey row referencing rows of two tables gives each table's group only that table's rows:
    ' the flat layer's group step, run on a storey table whose jump column reaches two tables, each
    ' joined to the storey table by a springboard classification of its own. Process stops before
    ' that step (above), so the step is called itself.
    <Fact>
    Public Sub FlatLayerGroupsHoldOnlyTheRowsOfTheirOwnTable()
        Dim model As Model = NewIfc4Model()
        Dim cube As Cube = model.Cube
        Dim source = DC.Identities.GetBelritroIdenitificationSource(cube)
        Dim storey As Table = model.Tables.Add(cube.Identities.Add("Storey", "Storey"))
        storey.Classifications.Add(cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcBuildingStorey"), "IfcBuildingStorey", "", source))
        Dim jump As ColumnBase = storey.Columns.Add(cube.Identities.Add(Identities.GetJumpAttributeIdentityKey("strJumpEntityName", "strJumpAttributeName"), "Jump"), DataModel.Columns.ColumnType.Reference, AggregationType.List)
        Dim root = cube.Classifications.Add(DC.Classifications.GetGroupCategoryRootKey(), "Group categories", "", source)
        Dim references As New DataModel.CellValues.ReferenceValueList()
        Dim tables As New List(Of Table)
        For Each name As String In {"Beams", "Slabs"}
            Dim table As Table = model.Tables.Add(cube.Identities.Add(name, name))
            table.AllowReferencedBy = True
            tables.Add(table)
            references.Add(table.Rows.Add().Reference)
            Dim springboard = cube.Classifications.Add(name & "Jump", name & "Jump", "", source, root)
            springboard.Metadata.SetItem("strJumpFromColumnKey", "Storey")
            springboard.Metadata.SetItem("strJumpToColumnKey", name)
            model.GroupCategories.Add(cube.Classifications.Add(Classifications.GetGroupCategoryInstanceKey(name), name, "", source))
        Next
        storey.Rows.Add().Cells.Add(jump.Key, references)

        ' The identity that names the groups, which no step of the built layer sets.
        Dim layer As New IFCFlatLayer()
        Dim hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(IFCFlatLayer).GetField("nameIdentity", hidden).SetValue(layer, cube.Identities.Add("Name", "Name"))
        GetType(IFCFlatLayer).GetMethod("CreateFlatLayerGroups", hidden).Invoke(layer, {model})

        For Each table As Table In tables
            Dim group = model.Groups.Cast(Of DataModel.RowGroupBase)().Single(Function(g) g.Classification.Key.Equals(cube.Classifications(table.Name & "Jump").Key))
            Assert.Equal({table.Name}, group.Rows.Cast(Of Row)().Select(Function(r) r.Table.Name).ToArray())
        Next
    End Sub

    ' The flat project table gets the responsible actor's organisation and person columns and the
    ' column its actors' address coordinates go to.
    <Fact>
    Public Sub SpatialElementsTemplateAddsTheProjectActorColumns()
        Dim model As Model = NewIfc4Model()
        Dim project As Table = model.Tables.Add(model.Cube.Identities.Add("Project", "Project"))
        project.Rows.Add()
        ' The flat layer's actor identities, which the template reads the project's actors by.
        For Each name As String In {"Actors", "Actor", "ActorType", "Address", "Coordinates"}
            model.Cube.Identities.Add(name, name)
        Next
        Dim columns As Integer = project.Columns.Count

        Call New SpatialElementsTemplate().Apply(NewView(model))

        Assert.Equal(columns + 3, project.Columns.Count)
    End Sub

    ' A spatial element whose placement has no location gets a location text without
    ' coordinates, not those of the element before it.
    <Fact>
    Public Sub SpatialElementsTemplateWritesNoCoordinatesForAPlacementWithoutLocation()
        Dim model As Model = NewIfc4Model()
        model.Tables.Add(model.Cube.Identities.Add("SourceTable", "SourceTable"))
        ' The classification the template gives its location-text column.
        model.Cube.Classifications.Add("passport_ID", "passport_ID", "", DC.Identities.GetBelritroIdenitificationSource(model.Cube))
        Dim points As Table = model.Tables.Add(model.Cube.Identities.Add("Point", "Point"))
        Dim point As Row = points.Rows.Add()
        Dim coordinates As New DataModel.CellValues.MeasureValueList()
        For Each value In {1.0, 2.0, 3.0}
            coordinates.AddItem(value)
        Next
        point.Cells.Add(points.Columns.Add(model.Cube.Identities.Add("Coordinates", "Coordinates"), Units.UnitType.Length, AggregationType.List).Key, coordinates)
        Dim axes As Table = model.Tables.Add(model.Cube.Identities.Add("Axis", "Axis"))
        Dim location As ColumnBase = axes.Columns.Add(model.Cube.Identities.Add("Location", "Location"), DataModel.Columns.ColumnType.Reference)
        Dim placements As Table = model.Tables.Add(model.Cube.Identities.Add("Placement", "Placement"))
        Dim relative As ColumnBase = placements.Columns.Add(model.Cube.Identities.Add("RelativePlacement", "RelativePlacement"), DataModel.Columns.ColumnType.Reference)
        Dim elements As Table = model.Tables.Add(model.Cube.Identities.Add("SpatialElement", "SpatialElement"))
        Dim objectPlacement As ColumnBase = elements.Columns.Add(model.Cube.Identities.Add("ObjectPlacement", "ObjectPlacement"), DataModel.Columns.ColumnType.Reference)
        Dim located As Row = elements.Rows.Add()
        Dim unlocated As Row = elements.Rows.Add()
        For Each element In {located, unlocated}
            Dim axis As Row = axes.Rows.Add()
            If element Is located Then axis.Cells.Add(location.Key, point.Reference)
            Dim placement As Row = placements.Rows.Add()
            placement.Cells.Add(relative.Key, axis.Reference)
            element.Cells.Add(objectPlacement.Key, placement.Reference)
        Next

        Call New SpatialElementsTemplate().Apply(NewView(model))

        Dim text As ColumnBase = elements.Columns(DC.Identities.GetIdentity("Construction_Date", model).Key)
        Assert.StartsWith("X: 1", located.Helper.GetString(text))
        Assert.Equal("X: , Y: , Z: , Angle: -", unlocated.Helper.GetString(text))
    End Sub

    ' A model with the referenced-values table but no spatial elements still gets its address
    ' columns, the template's step after the location texts.
    <Fact>
    Public Sub SpatialElementsTemplateGoesOnWithoutSpatialElements()
        Dim model As Model = NewIfc4Model()
        model.Tables.Add(model.Cube.Identities.Add("SourceTable", "SourceTable"))
        Dim addresses As Table = model.Tables.Add(model.Cube.Identities.Add("Address", "Address"))

        Call New SpatialElementsTemplate().Apply(NewView(model))

        Assert.True(addresses.Columns.Contains(Identities.GetFlatAddressIdentity("Name", "Reference", model.Cube).Key))
    End Sub

    Private Shared Function NewView(model As Model) As DataModelView.ModelView
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Return view
    End Function

End Class
