Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Layers
Imports Lorrevan = Belritro.Lorrevan.Developer.Core.Modules.IFC4Layers
Imports Xunit
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC

' The IFC4 templates and the remaining layers, on a model of part 013's table builders.
Public Class TemplateJobTests

    ''' <summary>
    ''' Every test in this class starts from this helper: a fresh cube with one model and the IFC4
    ''' tables of the chosen table type. The default FullAccess lets tests add rows and columns
    ''' freely; the open-layer test passes MemoryStream so that a table converted to FullAccessTable
    ''' stands out from the tables left alone.
    ''' </summary>
    Private Shared Function NewIfc4Model(Optional tableType As TableType = TableType.FullAccess) As Model
        ' Application.Version is shared global state, so it is set to the same value before the
        ' tables are added on each call.
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim model As Model = New Cube().Models.Add()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(tableType, False), False)
        Return model
    End Function

    ''' <summary>
    ''' Gathers the targets' references into one ReferenceValueList and stores it as the row's cell
    ''' for the column. The tests only pass columns created with AggregationType.List. With no
    ''' targets, the cell would hold an empty list.
    ''' </summary>
    Private Shared Sub AddReferences(row As Row, column As ColumnBase, ParamArray targets As Row())
        Dim values As New ReferenceValueList()
        For Each target In targets
            values.Add(target.Reference)
        Next
        row.Cells.Add(column.Key, values)
    End Sub

    ' An element whose DCTable138 references reach a row of the ToPart table has parts.
    <Fact>
    Public Sub ElementsWithPartsMarksElementsThatHaveParts()
        Dim model As Model = NewIfc4Model()
        ' ToPart is not one of the IFC4 tables, so it is created here from a new identity.
        Dim toPart As Table = model.Tables.Add(model.Cube.Identities.Add("ToPart", "ToPart"))
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        ' The parts relation is a list-reference column on IfcWall, filled through AddReferences.
        Dim parts As ColumnBase = wall.Columns.Add(model.Cube.Identities.Add("DCTable138", "DCTable138"), DataModel.Columns.ColumnType.Reference, AggregationType.List)
        Dim withParts As Row = wall.Rows.Add()
        Dim withoutParts As Row = wall.Rows.Add()
        ' Only withParts references a ToPart row; withoutParts gets no cell in the relation column
        ' at all.
        AddReferences(withParts, parts, toPart.Rows.Add())

        Call New ElementsWithPartsTemplate().Apply(NewView(model))

        ' The HasParts column is looked up only after Apply, so the template must have added it to
        ' the wall table.
        Dim hasParts As ColumnBase = wall.Columns(DC.Identities.GetIdentity("HasParts", model).Key)
        Assert.True(withParts.Helper.GetBooleanValue(hasParts).Value)
        ' Value is read for the row without parts as well, so the test expects the template to
        ' write a value for that row, not leave its cell empty.
        Assert.False(withoutParts.Helper.GetBooleanValue(hasParts).Value)
    End Sub

    ' Tables of the common-subtyping classification become full-access tables.
    <Fact>
    Public Sub OpenLayerConvertsSubtypingTablesToFullAccess()
        Dim model As Model = NewIfc4Model(TableType.MemoryStream)
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        ' The common-subtyping classification is created under the Belritro identification source,
        ' and its inheritance-hierarchy key is derived from the name.
        Dim subtyping = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcCommonSubtyping"), "IfcCommonSubtyping", "", source)
        ' The exclude classification and the two identities are only set up here; no assert reads
        ' them.
        model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcExcludeSemantics"), "IfcExcludeSemantics", "", source)
        model.Cube.Identities.Add("IfcSemanticIdentity", "IfcSemanticIdentity")
        model.Cube.Identities.Add("IfcPrimaryKeyIdentity", "IfcPrimaryKeyIdentity")
        ' Only IfcWall gets the subtyping classification, so IfcSlab is the table that must keep
        ' its MemoryStream type.
        model.Tables(Identities.GetEntityIdentityKey("IfcWall")).Classifications.Add(subtyping)

        ' Unlike the templates, the layer is processed on the model itself rather than through a
        ' view.
        Call New IFCOpenLayer().Process(model)

        Assert.IsAssignableFrom(Of FullAccessTable)(model.Tables(Identities.GetEntityIdentityKey("IfcWall")))
        Assert.False(TypeOf model.Tables(Identities.GetEntityIdentityKey("IfcSlab")) Is FullAccessTable)
    End Sub


    ' The jump layer runs once per model with the voids relation table and marks it done. (Its
    ' columns stop in part 013's Jump.AddJumpColumns: the relation attribute keys, written from
    ' their caller, are no "table|entity|attribute" keys, so it throws, reported as a warning.)
    <Fact>
    Public Sub JumpLayerRunsOncePerModel()
        Dim model As Model = NewIfc4Model()
        Dim layer As New IFCJumpLayer()
        Dim runs As Integer = 0
        ' Each ProgressInfoChanged raise counts as one run, so a second Process that returned
        ' early would leave the count at one.
        AddHandler layer.ProgressInfoChanged, Sub(message) runs += 1

        layer.Process(model)
        ' The second call on the same model is the one that must be skipped.
        layer.Process(model)

        Assert.Equal(1, runs)
        ' The metadata entry is the marker the layer leaves on the model after its run.
        Assert.True(model.Metadata.Contains("DCMOD_IFC_JUMP"))
    End Sub

    ' A grid reaches its axes through its FaceExtrusions/FacePolygons/WireExtrusions references;
    ' each axis row carries a 2D actor as part 015's ActorQueueHelper leaves it (a top branch
    ' holding a branch of grid-line leaves), and the grid a 3D actor. The template gathers the axes' leaves of all the
    ' relations under a new 2D actor of the grid, placed as the grid's 3D actor. A grid without
    ' axes is passed over before its 3D actor is read.
    <Fact>
    Public Sub GridAxisGeometryGivesGridsTheirAxesIn2D()
        Dim model As Model = NewIfc4Model()
        ' IfcGridAxis is not among the IFC4 tables, so it is added from a new identity.
        Dim axes As Table = model.Tables.Add(model.Cube.Identities.Add("IfcGridAxis", "IfcGridAxis"))
        Dim grids As Table = model.Tables(Identities.GetEntityIdentityKey("IfcGrid"))
        Dim grid As Row = grids.Rows.Add()
        ' withoutAxes gets neither relation cells nor a 3D actor.
        Dim withoutAxes As Row = grids.Rows.Add()
        Dim leaves As New List(Of Geometry2DLeafNode)
        ' Each pass builds one axis row with its own 2D actor and links the grid to it through a
        ' separate relation column.
        For Each relation In {"FaceExtrusions", "WireExtrusions"}
            Dim lines As New Geometry2DBranchNode(model.ReferenceGeometry2D)
            ' The coordinates use leaves.Count as y: the first pass gives a line from (0,0,0) to
            ' (10,0,0), the second from (0,1,0) to (10,1,0). Each returned leaf is kept for the
            ' final comparison.
            leaves.Add(lines.AddChildGridLineNode(relation, {0, leaves.Count, 0, 10, leaves.Count, 0}, {0, 1}))
            Dim axisActor As Actor2D = model.ReferenceGeometry2D.Actors.CreateActor()
            DirectCast(axisActor.TopNode, Geometry2DBranchNode).AddChildNode(lines)
            ' The actor is registered with the model before the axis row refers to its key.
            model.ReferenceGeometry2D.Actors.Add(axisActor)
            Dim axis As Row = axes.Rows.Add()
            axis.ReferenceGeometry2D.AddActor(axisActor.Key)
            ' A fresh list-reference column is created for each relation name, and the grid
            ' references the axis through it.
            AddReferences(grid, grids.Columns.Add(model.Cube.Identities.Add(relation, relation), DataModel.Columns.ColumnType.Reference, AggregationType.List), axis)
        Next
        ' A 16-value matrix that is the identity apart from 5, 5, 0 in the first three entries of
        ' its last row, so a copied transformation cannot be mistaken for a default one.
        Dim placement As Double() = {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 5, 5, 0, 1}
        ' Actors.Add builds the 3D actor from the matrix, and the grid's 3D geometry is given that
        ' actor's key.
        grid.ReferenceGeometry3D.AddActor(model.ReferenceGeometry3D.Actors.Add(placement).Key)

        Call New Lorrevan.IFCGridAssignAxisGeometry().Apply(NewView(model))

        ' Single() requires the grid to end up with exactly one 2D actor.
        Dim gridActor As Actor2D = model.ReferenceGeometry2D.Actors(grid.ReferenceGeometry2D.ActorKeys.Single())
        ' Both sides are ordered by KeyValue, so the order in which the template gathers the
        ' leaves of the two relations does not matter; only the set must match.
        Assert.Equal(leaves.OrderBy(Function(l) l.KeyValue), gridActor.TopNode.GetLeafNoddes().OrderBy(Function(l) l.KeyValue))
        ' The new top node's transformation must equal the grid's 3D placement.
        Assert.Equal(placement, gridActor.TopNode.Transformation)
        ' The grid without axes must not receive a 2D actor at all.
        Assert.False(withoutAxes.HasReferenceGeometry2D)
    End Sub

    ' A grid with axes but no 3D actor, and a grid whose axes match another grid's, each get a 2D
    ' actor of the model holding their axes.
    <Fact>
    Public Sub GridAxisGeometryGivesGridsWithout3DOrWithSharedAxesTheir2DActor()
        Dim model As Model = NewIfc4Model()
        Dim axes As Table = model.Tables.Add(model.Cube.Identities.Add("IfcGridAxis", "IfcGridAxis"))
        Dim grids As Table = model.Tables(Identities.GetEntityIdentityKey("IfcGrid"))
        ' A single axis with one grid line serves both grids.
        Dim lines As New Geometry2DBranchNode(model.ReferenceGeometry2D)
        lines.AddChildGridLineNode("WireExtrusions", {0, 0, 0, 10, 0, 0}, {0, 1})
        Dim axisActor As Actor2D = model.ReferenceGeometry2D.Actors.CreateActor()
        DirectCast(axisActor.TopNode, Geometry2DBranchNode).AddChildNode(lines)
        model.ReferenceGeometry2D.Actors.Add(axisActor)
        Dim axis As Row = axes.Rows.Add()
        axis.ReferenceGeometry2D.AddActor(axisActor.Key)
        Dim relation As ColumnBase = grids.Columns.Add(model.Cube.Identities.Add("WireExtrusions", "WireExtrusions"), DataModel.Columns.ColumnType.Reference, AggregationType.List)
        Dim first As Row = grids.Rows.Add()
        Dim second As Row = grids.Rows.Add()
        AddReferences(first, relation, axis)
        ' Both grids reference the same axis row, and neither of them has a 3D actor.
        AddReferences(second, relation, axis)

        Call New Lorrevan.IFCGridAssignAxisGeometry().Apply(NewView(model))

        For Each grid In {first, second}
            ' The key must be in the model's actor collection, so the actor has to be added to the
            ' model and not just created.
            Assert.True(model.ReferenceGeometry2D.Actors.Contains(grid.ReferenceGeometry2D.ActorKeys.Single()))
        Next
    End Sub

    ' A SPACE row gets the address values (here the elevation) of the row its REFERENCE_1 names.
    <Fact>
    Public Sub LorrevanSpatialElementsTemplateCopiesTheReferencedAddress()
        Dim model As Model = NewIfc4Model()
        Dim storeys As Table = model.Tables.Add(model.Cube.Identities.Add("Storey", "Storey"))
        Dim storey As Row = storeys.Rows.Add()
        ' The elevation is kept as the string "3.50"; the assert compares strings, so the value is
        ' never converted to a number.
        storey.Cells.Add(storeys.Columns.Add(model.Cube.Identities.Add("VALUE_1", "VALUE_1"), DataModel.Columns.ColumnType.String).Key, New StringValue("3.50"))
        Dim spaces As Table = model.Tables.Add(model.Cube.Identities.Add("SPACE", "SPACE"))
        Dim space As Row = spaces.Rows.Add()
        ' REFERENCE_1 is a single reference column with no aggregation, so the cell holds the
        ' storey's reference directly instead of a list.
        space.Cells.Add(spaces.Columns.Add(model.Cube.Identities.Add("REFERENCE_1", "REFERENCE_1"), DataModel.Columns.ColumnType.Reference).Key, storey.Reference)

        Call New Lorrevan.SpatialElementsTemplate().Apply(NewView(model))

        ' The elevation column's identity comes from GetFlatAddressIdentity with "CONTAINS" and
        ' "Elevation", and it is looked up after Apply.
        Dim elevation = Identities.GetFlatAddressIdentity("CONTAINS", "Elevation", model.Cube)
        Assert.Equal("3.50", space.Helper.GetString(spaces.Columns(elevation.Key)))
    End Sub

    ' A CLASS row whose owning user's organisation leads to a PERSON row gets that person's name in
    ' its person column, not in its organisation column.
    <Fact>
    Public Sub LorrevanSpatialElementsTemplateFillsTheOwnersPersonColumn()
        Dim model As Model = NewIfc4Model()
        ' The ACTOR_RELATIONSHIP identity is only registered; no rows or columns use it.
        model.Cube.Identities.Add("ACTOR_RELATIONSHIP", "ACTOR_RELATIONSHIP")
        Dim persons As Table = model.Tables.Add(model.Cube.Identities.Add("PERSON", "PERSON"))
        Dim person As Row = persons.Rows.Add()
        person.Cells.Add(persons.Columns.Add(model.Cube.Identities.Add("NAME", "NAME"), DataModel.Columns.ColumnType.String).Key, New StringValue("Anna"))
        Dim organizations As Table = model.Tables.Add(model.Cube.Identities.Add("ORGANIZATION", "ORGANIZATION"))
        Dim organization As Row = organizations.Rows.Add()
        ' The organisation's IFCORGANIZATION column points at the person row, so the chain runs
        ' CLASS, then ACTOR, then ORGANIZATION, then PERSON.
        organization.Cells.Add(organizations.Columns.Add(model.Cube.Identities.Add("IFCORGANIZATION", "IFCORGANIZATION"), DataModel.Columns.ColumnType.Reference).Key, person.Reference)
        ' Unlike the other tables here, ACTOR takes its identity from DC.Identities.GetIdentity.
        Dim actors As Table = model.Tables.Add(DC.Identities.GetIdentity("ACTOR", model))
        Dim actor As Row = actors.Rows.Add()
        actor.Cells.Add(actors.Columns.Add(model.Cube.Identities.Add("Organization", "Organization"), DataModel.Columns.ColumnType.Reference).Key, organization.Reference)
        Dim classes As Table = model.Tables.Add(model.Cube.Identities.Add("CLASS", "CLASS"))
        Dim owned As Row = classes.Rows.Add()
        ' OWNINGUSER is a list-reference column holding the single actor row.
        AddReferences(owned, classes.Columns.Add(model.Cube.Identities.Add("OWNINGUSER", "OWNINGUSER"), DataModel.Columns.ColumnType.Reference, AggregationType.List), actor)

        Call New Lorrevan.SpatialElementsTemplate().Apply(NewView(model))

        Dim personName = Identities.GetFlatActorPersonIdentity("NAME", "Organization", model.Cube)
        ' Both identities are built from "NAME" and "Organization"; they differ only in the person
        ' or organisation helper that makes them.
        Dim organizationName = Identities.GetFlatActorOrganizationIdentity("NAME", "Organization", model.Cube)
        Assert.Equal("Anna", owned.Helper.GetString(classes.Columns(personName.Key)))
        ' The organisation column is looked up and its cell read, so the test expects the template
        ' to create that column but leave this row's cell without a value.
        Assert.False(owned.Cells(classes.Columns(organizationName.Key).Key).HasValue)
    End Sub

    ' An element of the geometric-context layer that is part of an assembly (through IfcRelNests)
    ' in the Layers table hands its components to the assembly and is removed.
    <Fact>
    Public Sub RemoveAssembliesMovesComponentsToTheAssembly()
        Dim model As Model = NewIfc4Model()
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        ' The classification name "I4L.PA.TOV" is used as it stands, both for the hierarchy key
        ' and for the display name.
        Dim context = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("I4L.PA.TOV"), "I4L.PA.TOV", "", source)
        Dim component = DC.Identities.GetIdentity("Composition.IFC.IfcElementComponent", model)
        Dim nests = DC.Identities.GetIdentity("Composition.IFC.IfcRelNests", model)
        Dim layers As Table = model.Tables.Add(model.Cube.Identities.Add("Layers", "Layers"))
        Dim assembly As Row = layers.Rows.Add()
        Dim plates As Table = model.Tables(Identities.GetEntityIdentityKey("IfcPlate"))
        ' The assembly row already references one plate, so the moved plate has to join an
        ' existing list.
        AddReferences(assembly, layers.Columns.Add(component, DataModel.Columns.ColumnType.Reference, AggregationType.List), plates.Rows.Add())
        Dim beams As Table = model.Tables(Identities.GetEntityIdentityKey("IfcBeam"))
        ' Only IfcBeam carries the context classification, so only its rows are candidates for
        ' removal.
        beams.Classifications.Add(context)
        Dim part As Row = beams.Rows.Add()
        Dim plate As Row = plates.Rows.Add()
        AddReferences(part, beams.Columns.Add(component, DataModel.Columns.ColumnType.Reference, AggregationType.List), plate)
        ' The beam row points at its plate through the component column and at the assembly row
        ' through the nests column.
        AddReferences(part, beams.Columns.Add(nests, DataModel.Columns.ColumnType.Reference, AggregationType.List), assembly)

        Call New Lorrevan.RemoveAssembliesTemplate().Apply(NewView(model))

        ' The assembly's component list must now contain the plate that the beam referenced.
        Assert.Contains(plate.Reference, assembly.Helper.GetReferenceValueList(component))
        ' The beam row itself must be gone from its table.
        Assert.Equal(0, beams.Rows.Count)
    End Sub

    ' On a model without the geometric-context classification the template stops, and the model's
    ' events run again after it.
    <Fact>
    Public Sub RemoveAssembliesResumesTheModelEventsWhenItStops()
        Dim model As Model = NewIfc4Model()

        ' Record.Exception catches whatever the template throws, so the assert below runs whether
        ' the template throws or returns.
        Record.Exception(Sub() Call New Lorrevan.RemoveAssembliesTemplate().Apply(NewView(model)))

        Assert.False(model.IsSuspendedEvents)
    End Sub

    ' Tables of the IFC4 classification get the semantic layer-assignment column once the model
    ' has the semantic-meaning identity and the Item table.
    <Fact>
    Public Sub LayerAssignmentAddsTheLayerColumnToIfcTables()
        Dim model As Model = NewIfc4Model()
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        Dim ifc4 = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IFC4"), "IFC4", "", source)
        ' The identity name is used exactly as the test spells it.
        model.Cube.Identities.Add("SchamatischeBedeutung", "SchamatischeBedeutung")
        model.Tables.Add(model.Cube.Identities.Add("Item", "Item"))
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        wall.Classifications.Add(ifc4)
        ' One wall row gives the template a row to work on.
        wall.Rows.Add()

        Call New LayerAssignmentAndRenderingColorsTemplate().Apply(NewView(model))

        ' The layer-assignment column must exist on the classified wall table after Apply.
        Assert.True(wall.Columns.Contains(DC.Identities.GetIdentity("SemanticLayerAssignment", model).Key))
    End Sub

    ' A wall whose material's "MATERIAL COLOUR" representation leads to a colour with a negative
    ' alpha gets a fully transparent appearance.
    <Fact>
    Public Sub RenderingColorsGiveANegativeAlphaFullTransparency()
        Dim model As Model = NewIfc4Model()
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        Dim ifc4 = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IFC4"), "IFC4", "", source)
        model.Cube.Identities.Add("SchamatischeBedeutung", "SchamatischeBedeutung")
        model.Tables.Add(model.Cube.Identities.Add("Item", "Item"))
        Dim values As Table = model.Tables.Add(DC.Identities.GetIdentity("ColourValues", model))
        Dim rgb As Row = values.Rows.Add()
        ' Each RGB component is set to 0.5, so only the alpha value is out of the ordinary.
        For Each component In {"IfcColourRgb_Red_1", "IfcColourRgb_Green_2", "IfcColourRgb_Blue_3"}
            rgb.Cells.Add(values.Columns.Add(DC.Identities.GetIdentity(component, model), DataModel.Columns.ColumnType.Double).Key, New DoubleValue(0.5))
        Next
        Dim colours As Table = model.Tables.Add(DC.Identities.GetIdentity("ColourIdentity1", model))
        Dim colour As Row = colours.Rows.Add()
        colour.Cells.Add(colours.Columns.Add(DC.Identities.GetIdentity("ColourValues", model), DataModel.Columns.ColumnType.Reference).Key, rgb.Reference)
        ' The negative alpha is the case under test.
        colour.Cells.Add(colours.Columns.Add(DC.Identities.GetIdentity("AlphaValue", model), DataModel.Columns.ColumnType.Double).Key, New DoubleValue(-0.5))
        ' chain holds the most recently built row. Each link string has the form "Table.Column":
        ' the loop creates that table, gives its new row a list-reference column pointing at the
        ' previous row, and moves chain to the new row.
        Dim chain As Row = colour
        ' Traced: IfcColourRgb points at the colour row, ColourTableIdentity at that row,
        ' Representation at that one, and Material at the Representation row, so chain ends on the
        ' Material row.
        For Each link In {"IfcColourRgb.ItemsIfcColourRgb", "ColourTableIdentity.ColourRows", "Representation.IfcRepresentationItem", "Material.IfcMaterialDefinitionRepresentation"}
            Dim names As String() = link.Split("."c)
            Dim table As Table = model.Tables.Add(DC.Identities.GetIdentity(names(0), model))
            Dim row As Row = table.Rows.Add()
            AddReferences(row, table.Columns.Add(DC.Identities.GetIdentity(names(1), model), DataModel.Columns.ColumnType.Reference, AggregationType.List), chain)
            ' Only the Representation row carries a Description, with the text that identifies the
            ' material-colour representation.
            If names(0) = "Representation" Then row.Cells.Add(table.Columns.Add(DC.Identities.GetIdentity("Description", model), DataModel.Columns.ColumnType.String).Key, New StringValue("Material colour"))
            chain = row
        Next
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        wall.Classifications.Add(ifc4)
        Dim element As Row = wall.Rows.Add()
        ' The wall reaches the Material row through a single-reference IfcSpaceMaterial column.
        element.Cells.Add(wall.Columns.Add(DC.Identities.GetIdentity("IfcSpaceMaterial", model), DataModel.Columns.ColumnType.Reference).Key, chain.Reference)

        Call New LayerAssignmentAndRenderingColorsTemplate().Apply(NewView(model))

        ' A negative alpha must come out as a transparency of exactly 1.0.
        Assert.Equal(1.0, element.Appearance3DOverride.Transparency.Value)
    End Sub

    ' The geometry-types table is classified as added from a template, and each table of the
    ' geometry classification gets the type column.
    <Fact>
    Public Sub GeometryTypesAddsTheClassifiedTypeTable()
        Dim model As Model = NewIfc4Model()
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        ' The classification keys are used exactly as written; the display names here differ from
        ' the key names.
        Dim geometry = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("UNRESOLVED_8562"), "Geometry", "", source)
        ' The Type classification is created but assigned to no table.
        model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("UNRESOLVED_17348"), "Type", "", source)
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        ' Only IfcWall is in the geometry classification, so it is the table expected to get the
        ' type column.
        wall.Classifications.Add(geometry)

        Call New GeometryTypesTemplate().Apply(NewView(model))

        ' The types table is found by its identity key after Apply, so the template must have
        ' created it.
        Dim types As Table = model.Tables(DC.Identities.GetIdentity("iso_geometry_types", model).Key)
        Assert.True(types.Classifications.Contains(DC.Classifications.KEY_ADDEDFROMTEMPLATE))
        Assert.True(wall.Columns.Contains(DC.Identities.GetIdentity("common_type", model).Key))
    End Sub

    ''' <summary>
    ''' Creates a PlainView and registers it in the model's views under a fresh random Guid; each
    ''' call therefore adds another view, and the templates are applied to that view.
    ''' </summary>
    Private Shared Function NewView(model As Model) As DataModelView.ModelView
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Return view
    End Function

End Class
