Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ''' <summary>
    ''' Tags each IFC4 table of the model with its semantic identity from the cube. It then attaches
    ''' the interfaces, unit references and triggers that each table needs. Tables are handled one
    ''' at a time in a fixed order. Nothing here checks whether a table already carries an identity,
    ''' so how a repeated run behaves depends on Identities.Add.
    ''' </summary>
    Public Shared Sub AddBelritroIdentitiesToIfcTables(model As DataModel.Model)
        ' One variable is reused for every table. Each block must reassign it from model.Tables
        ' before adding anything. Otherwise the identity and interfaces land on whichever table
        ' the previous block left in it.
        Dim ifcTable As DataModel.Table
        ' The cube is read into a local once and passed to every GetIdentity call below, so all
        ' identities in this method resolve against the same cube object, even if model.Cube were
        ' reassigned while the method runs.
        Dim cube As Cube = model.Cube

        ' These identities are shared by several tables. Each is fetched from the cube once, and
        ' the same instances are handed to the code-class, entity container and property interface
        ' helpers below.
        Dim globalId As Identification.SemanticIdentity = Nothing
        ' The Nothing initialisers have no effect on the result, because each of these shared
        ' identities is assigned from the cube below before any helper call reads it.
        Dim revisionId As Identification.SemanticIdentity = Nothing
        Dim modificationId As Identification.SemanticIdentity = Nothing
        Dim boundaryId As Identification.SemanticIdentity = Nothing
        Dim symbolId As Identification.SemanticIdentity = Nothing
        Dim organizationId As Identification.SemanticIdentity = Nothing
        Dim roleId As Identification.SemanticIdentity = Nothing

        ' The GUID identity goes to the code-class call and to all five entity container calls:
        ' Representation, RepresentationItem, ProductRepresentation, ConnectionGeometry and the
        ' style model mapper. Fetching it once here means they all receive one instance rather
        ' than making separate lookups.
        globalId = Libraries.DC.Identities.GetIdentity(TextIDs._GUID, cube)
        ' revisionId reaches the code-class call, every entity container call and the
        ' classification mapper's property interface call. The SI unit mapper's property call
        ' leaves it out and passes only modificationId.
        revisionId = Libraries.DC.Identities.GetIdentity(TextIDs.RevisionId, cube)
        ' modificationId is the only shared identity passed to all three identity-taking helpers:
        ' the code-class call, every entity container call, and both property interface calls that
        ' take identities (the classification and SI unit mappers).
        modificationId = Libraries.DC.Identities.GetIdentity(TextIDs.ModificationTime, cube)
        ' boundaryId is passed to the code-class call and the five entity container calls, and to
        ' no other helper in this method.
        boundaryId = Libraries.DC.Identities.GetIdentity(TextIDs.Boundary, cube)
        ' symbolId is used by exactly two calls: the code-class helper for the classification
        ' table and the style model mapper's entity container call. The four representation-style
        ' container calls do not receive it.
        symbolId = Libraries.DC.Identities.GetIdentity(TextIDs.Symbol, cube)
        ' organizationId goes to the code-class call and to every entity container call. Like
        ' boundaryId, it is never handed to the property, reference or element helpers.
        organizationId = Libraries.DC.Identities.GetIdentity(TextIDs.Organization, cube)
        ' roleId goes only to the five entity container calls. The code-class call, the one other
        ' place that takes a list of shared identities, is made without it.
        roleId = Libraries.DC.Identities.GetIdentity(TextIDs.Role, cube)

        ' Almost every block follows the same shape: look the table up by its IfcTableIds key, add
        ' its identity, then call the helpers. Only the BaseUnit-triggered units after LengthUnit
        ' add their trigger before the identity, so keep identity-first when adding a new block
        ' unless it belongs to that group.
        ifcTable = model.Tables(Constants.IfcTableIds.Classification)
        ' The classification identity is fetched at the point of use rather than cached with the
        ' shared ones, because only this table needs it. Every table-specific identity below is
        ' handled the same way: one GetIdentity call per table, with a TextIDs key matching the
        ' table.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Classification, cube))
        ' AddReferenceInterfacesToTable takes only the table. The element, code-class, entity
        ' container, unit reference and trigger helpers are all given the model as well.
        AddReferenceInterfacesToTable(ifcTable)

        ' The code-class helper gets the classification table together with the global,
        ' modification, revision, boundary, organization and symbol identities. roleId is not
        ' passed here, unlike in the representation calls.
        AddCodeClassInterfacesToEntityTables(model, ifcTable, Constants.IfcTextIds.Classification, globalId, modificationId, revisionId, boundaryId, organizationId, symbolId)

        ' ClassificationReference gets reference interfaces only. Unlike Classification, it has no
        ' code-class call, so none of the shared identities are passed for it.
        ifcTable = model.Tables(Constants.IfcTableIds.ClassificationReference)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ClassificationReference, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' The table key here is IfcRelations while the identity key is TextIDs.Relations. The
        ' block pairs them only by position, so a change to either constant must keep the two
        ' matched.
        ifcTable = model.Tables(Constants.IfcTableIds.IfcRelations)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Relations, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' Relation is tagged and given reference interfaces in the same two steps as IfcRelations
        ' above, with no shared identities.
        ifcTable = model.Tables(Constants.IfcTableIds.Relation)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Relation, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' From Property through Occurrence, every table gets element interfaces. The element
        ' helper is the only one in this stretch that receives the model; the property helper
        ' works from the table alone.
        ifcTable = model.Tables(Constants.IfcTableIds.Property)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Property, cube))
        ' This is the one-argument form of AddPropertyInterfacesToTable. Only the classification
        ' and SI unit mappers call it with a table name and identities; every other property call
        ' in the method uses this form.
        AddPropertyInterfacesToTable(ifcTable)
        ' Property gets both the property and the element interfaces. Set, Type and Occurrence
        ' follow the same pattern. EnumeratedValue and Quantity get only the element interfaces.
        AddElementInterfacesToTable(model, ifcTable)

        ' EnumeratedValue skips the property helper. To give it property interfaces as well, place
        ' that call before the element call, matching the order used for Property.
        ifcTable = model.Tables(Constants.IfcTableIds.EnumeratedValue)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.EnumeratedValue, cube))
        ' The same model instance is passed to every element call, so whatever the helper reads
        ' from the model is in the state left by the blocks that ran before it.
        AddElementInterfacesToTable(model, ifcTable)

        ' Quantity is handled like EnumeratedValue: its identity, then element interfaces, with
        ' the model passed to the helper.
        ifcTable = model.Tables(Constants.IfcTableIds.Quantity)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Quantity, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' Set repeats the Property order of identity, property interfaces, then element
        ' interfaces. All four tables in this group keep the property call first.
        ifcTable = model.Tables(Constants.IfcTableIds.Set)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Set, cube))
        AddPropertyInterfacesToTable(ifcTable)
        AddElementInterfacesToTable(model, ifcTable)

        ' Type uses the same three-step order as Set: two helper calls after its identity,
        ' property first.
        ifcTable = model.Tables(Constants.IfcTableIds.Type)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Type, cube))
        AddPropertyInterfacesToTable(ifcTable)
        AddElementInterfacesToTable(model, ifcTable)

        ' Occurrence closes the group of four tables that receive both property and element
        ' interfaces. After it, no table gets that combination again.
        ifcTable = model.Tables(Constants.IfcTableIds.Occurrence)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Occurrence, cube))
        AddPropertyInterfacesToTable(ifcTable)
        AddElementInterfacesToTable(model, ifcTable)

        ' Product's identity goes on first. Its two interface calls follow in
        ' reference-then-element order, the same order ProductInSpatialStructure uses below.
        ifcTable = model.Tables(Constants.IfcTableIds.Product)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Product, cube))
        ' Product and ProductInSpatialStructure pair the reference interfaces with the element
        ' interfaces, rather than the property interfaces.
        AddReferenceInterfacesToTable(ifcTable)
        ' As in every element call here, the model is the first argument and the freshly assigned
        ' table is the second.
        AddElementInterfacesToTable(model, ifcTable)

        ' ProductInSpatialStructure is handled identically to Product: one identity, plus
        ' reference and element interfaces.
        ifcTable = model.Tables(Constants.IfcTableIds.ProductInSpatialStructure)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ProductInSpatialStructure, cube))
        AddReferenceInterfacesToTable(ifcTable)
        AddElementInterfacesToTable(model, ifcTable)

        ' ifcTable must be reassigned to Project before the two unit reference calls below, since
        ' they read it both as the table argument and implicitly as the target.
        ifcTable = model.Tables(Constants.IfcTableIds.Project)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Project, cube))
        ' Project gets no reference, property or element interfaces, only these unit references.
        ' The third argument is the Project units mapping id rather than the table name. The pair
        ' differs in the property (DimensionExponents, then SIPrefix), and only the second ends
        ' with UnitType.SIPrefix.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, Constants.IfcMappingIds.Project.Units, TextIDs.UnitType, TextIDs.DimensionExponents, UnitType.Undefined, UnitType.Undefined)
        ' Read this together with the call above. Together they give the Project units entry one
        ' link through DimensionExponents and one through SIPrefix. Removing this call leaves only
        ' the DimensionExponents form, with Undefined in both trailing arguments.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, Constants.IfcMappingIds.Project.Units, TextIDs.UnitType, TextIDs.SIPrefix, UnitType.Undefined, UnitType.SIPrefix)
        ' This block follows Project's unit calls with no blank line, but it is a separate step.
        ' Reassigning ifcTable here is what ends the Project block, so the Project calls must stay
        ' above this line.
        ifcTable = model.Tables(Constants.IfcTableIds.Representation)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Representation, cube))
        ' Representation, RepresentationItem, ProductRepresentation and ConnectionGeometry all use
        ' the entity container interface. They pass the shared identities in the same order,
        ' ending with roleId, and get no reference or element interfaces.
        AddEntityContainerInterfaceToTable(model, ifcTable, Constants.IfcTextIds.Representation, globalId, modificationId, revisionId, boundaryId, organizationId, roleId)

        ' RepresentationItem passes its own IFC text id as the name argument, like Representation,
        ' rather than ifcTable.Name. The style model mapper is the only container call that passes
        ' ifcTable.Name.
        ifcTable = model.Tables(Constants.IfcTableIds.RepresentationItem)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RepresentationItem, cube))
        ' The helper receives the six identities by position. Swapping two here would bind each to
        ' the other's parameter without any compile-time error, since all of them have the same
        ' type.
        AddEntityContainerInterfaceToTable(model, ifcTable, Constants.IfcTextIds.RepresentationItem, globalId, modificationId, revisionId, boundaryId, organizationId, roleId)

        ' RepresentationMap gets element interfaces rather than the entity container interface
        ' used by the other representation tables.
        ifcTable = model.Tables(Constants.IfcTableIds.RepresentationMap)
        ' RepresentationMap gets its identity and element interfaces only, with no shared
        ' identities.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RepresentationMap, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' Material gets reference interfaces only, in the same way as ClassificationReference and
        ' Relation.
        ifcTable = model.Tables(Constants.IfcTableIds.Material)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Material, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' ProductRepresentation passes the same six shared identities, in the same order, as
        ' Representation, and its own IFC text id as the name.
        ifcTable = model.Tables(Constants.IfcTableIds.ProductRepresentation)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ProductRepresentation, cube))
        AddEntityContainerInterfaceToTable(model, ifcTable, Constants.IfcTextIds.ProductRepresentation, globalId, modificationId, revisionId, boundaryId, organizationId, roleId)

        ' Connection gets reference interfaces, while its geometry table below uses the entity
        ' container instead.
        ifcTable = model.Tables(Constants.IfcTableIds.Connection)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Connection, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' ConnectionGeometry is the last of the four representation-style container calls. After
        ' it, the only container call left is the style model mapper's, which takes seven
        ' identities in a different order.
        ifcTable = model.Tables(Constants.IfcTableIds.ConnectionGeometry)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ConnectionGeometry, cube))
        AddEntityContainerInterfaceToTable(model, ifcTable, Constants.IfcTextIds.ConnectionGeometry, globalId, modificationId, revisionId, boundaryId, organizationId, roleId)

        ' PointOnCurve's identity is added before its two unit references, in the same order as
        ' Project.
        ifcTable = model.Tables(Constants.IfcTableIds.PointOnCurve)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PointOnCurve, cube))
        ' PointOnCurve passes its own IFC text id where most tables pass ifcTable.Name, and uses
        ' TextIDs.Units as the attribute. PointOnSurface below does the same.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, Constants.IfcTextIds.PointOnCurve, TextIDs.Units, TextIDs.DimensionExponents, UnitType.Undefined, UnitType.Undefined)
        ' Without this second call, PointOnCurve's Units attribute would be linked through
        ' DimensionExponents only. Both calls pass Undefined as the second-to-last argument; only
        ' the last one changes.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, Constants.IfcTextIds.PointOnCurve, TextIDs.Units, TextIDs.SIPrefix, UnitType.Undefined, UnitType.SIPrefix)

        ' PointOnSurface repeats PointOnCurve's pair of calls, with its own IFC text id as the
        ' name argument.
        ifcTable = model.Tables(Constants.IfcTableIds.PointOnSurface)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PointOnSurface, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, Constants.IfcTextIds.PointOnSurface, TextIDs.Units, TextIDs.DimensionExponents, UnitType.Undefined, UnitType.Undefined)
        ' As with every pair in this method, the SIPrefix call comes second. Moving it first would
        ' change the order in which the two references reach the table.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, Constants.IfcTextIds.PointOnSurface, TextIDs.Units, TextIDs.SIPrefix, UnitType.Undefined, UnitType.SIPrefix)

        ' The general coordinate system gets reference interfaces, while the 2D and 3D tables
        ' below get element interfaces.
        ifcTable = model.Tables(Constants.IfcTableIds.CooordinateSystem)
        ' The coordinate system identity goes on before the reference interfaces, and no shared
        ' identities are passed.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CoordinateSystem, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' CooordinateSystem2D uses the element helper, so unlike the general coordinate system
        ' table it needs the model passed in.
        ifcTable = model.Tables(Constants.IfcTableIds.CooordinateSystem2D)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CoordinateSystem2D, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' The 3D coordinate system is handled exactly like the 2D one: identity, then element
        ' interfaces.
        ifcTable = model.Tables(Constants.IfcTableIds.CooordinateSystem3D)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CoordinateSystem3D, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' DegreeElevation gets reference interfaces only, while KnotMultiple below gets element
        ' interfaces.
        ifcTable = model.Tables(Constants.IfcTableIds.DegreeElevation)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DegreeElevation, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' KnotMultiple gets its identity and element interfaces, with the model passed as usual.
        ifcTable = model.Tables(Constants.IfcTableIds.KnotMultiple)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.KnotMultiple, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' Site gets element interfaces only. Product and ProductInSpatialStructure, by contrast,
        ' also get reference interfaces.
        ifcTable = model.Tables(Constants.IfcTableIds.Site)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Site, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' DesignTransferActionRelationships gets reference interfaces here. Its property set table
        ' and DtarMapper, near the end of the mapper group, get property interfaces instead.
        ifcTable = model.Tables(Constants.IfcTableIds.DesignTransferActionRelationships)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DesignTransferActionRelationships, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' The Annotation identity is added before both unit calls, so the table is tagged before
        ' any unit reference is attached.
        ifcTable = model.Tables(Constants.IfcTableIds.Annotation)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Annotation, cube))
        ' Annotation links ElementGeometry to units with the DimensionExponents and SIPrefix pair,
        ' the same pair used for the project and point tables. It gets no interfaces.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.ElementGeometry, TextIDs.DimensionExponents, UnitType.Undefined, UnitType.Undefined)
        ' Annotation's attribute is a Constants.IfcTextIds value (ElementGeometry), while
        ' VectorDirection below uses a TextIDs value (Orientation). Both kinds of id go into the
        ' same attribute parameter.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.ElementGeometry, TextIDs.SIPrefix, UnitType.Undefined, UnitType.SIPrefix)

        ' ColourSpecification gets element interfaces, while ColourRgb below gets reference
        ' interfaces, so the two colour tables end up with different interface sets.
        ifcTable = model.Tables(Constants.IfcTableIds.ColourSpecification)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ColourSpecification, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' ColourRgb gets its identity and reference interfaces only.
        ifcTable = model.Tables(Constants.IfcTableIds.ColourRgb)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ColourRgb, cube))
        AddReferenceInterfacesToTable(ifcTable)

        ' VectorDirection passes ifcTable.Name as the name argument, unlike the point tables,
        ' which pass their IFC text id.
        ifcTable = model.Tables(Constants.IfcTableIds.VectorDirection)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.VectorDirection, cube))
        ' VectorDirection links Orientation to units with the same DimensionExponents and SIPrefix
        ' pair.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.Orientation, TextIDs.DimensionExponents, UnitType.Undefined, UnitType.Undefined)
        ' This second call ends with SIPrefix. As with the other pairs, Undefined stays in the
        ' second-to-last position.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.Orientation, TextIDs.SIPrefix, UnitType.Undefined, UnitType.SIPrefix)

        ' This Ratio table gets element interfaces. The separate RatioMeasure table further down
        ' has its own key and gets its identity only.
        ifcTable = model.Tables(Constants.IfcTableIds.Ratio)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Ratio, cube))
        AddElementInterfacesToTable(model, ifcTable)

        ' ComplexProperty gets the single-argument property helper, the same as the mapping tables
        ' that follow.
        ifcTable = model.Tables(Constants.IfcTableIds.ComplexProperty)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ComplexProperty, cube))
        ' ComplexProperty gets the property interfaces without the element interfaces that
        ' Property gets.
        AddPropertyInterfacesToTable(ifcTable)

        ' The Mapping table's property interfaces go on before the input selector interfaces,
        ' which need the model as well as the table.
        ifcTable = model.Tables(Constants.IfcTableIds.Mapping)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Mapping, cube))
        AddPropertyInterfacesToTable(ifcTable)
        ' Mapping is the only table given the input selector interfaces, on top of its property
        ' interfaces.
        AddInputSelectorInterfacesToTable(model, ifcTable)

        ' From here on, the mapping and mapper tables get the property interfaces only. The
        ' exceptions are the classification, SI unit and style model mappers.
        ifcTable = model.Tables(Constants.IfcTableIds.CardinalMapping)
        ' CardinalMapping gets property interfaces only, with the one-argument form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CardinalMapping, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.CardinalConstantMapping)
        ' The table key CardinalConstantMapping is paired with the identity key
        ' ConstantCardinalMapping, with the words in the opposite order. A text search for one
        ' name will not find the other.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ConstantCardinalMapping, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' PredefinedMapping gets property interfaces only and no shared identities.
        ifcTable = model.Tables(Constants.IfcTableIds.PredefinedMapping)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PredefinedMapping, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' Mapper and the 35 MapperIfc tables after it run in alphabetical order. Most of these
        ' blocks pass only the table to the property helper, so moving one within the group
        ' changes no argument the others receive.
        ifcTable = model.Tables(Constants.IfcTableIds.Mapper)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Mapper, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcActorRole starts the MapperIfc run with the plain pattern: identity, then
        ' one-argument property interfaces.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcActorRole)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcActorRole, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcAddress follows the same two steps, with its identity keyed by
        ' TextIDs.MapperIfcAddress.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcAddress)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcAddress, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcApplication)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcApplication, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcApproval follows the plain two-step pattern like the mappers before it.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcApproval)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcApproval, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' The 2D and 3D axis placement mappers are tagged separately, each with its own identity
        ' key, and receive the same one-argument property call.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcAxis2Placement2D)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcAxis2Placement2D, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcAxis2Placement3D)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcAxis2Placement3D, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcCartesianPoint gets no unit reference, unlike the point-on-curve and
        ' point-on-surface tables.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcCartesianPoint)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcCartesianPoint, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcClassification)
        ' The classification mapper's identity goes on first. The property helper call after it is
        ' the only one in the method that receives three identity-related arguments beyond the
        ' table.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcClassification, cube))
        ' Unlike the other mapper tables, this one passes its own name and both the modification
        ' and revision identities to the property interface helper.
        AddPropertyInterfacesToTable(ifcTable, ifcTable.Name, modificationId, revisionId)

        ' MapperIfcColourSpecification returns to the plain form, so revisionId and modificationId
        ' are not passed here.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcColourSpecification)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcColourSpecification, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' The curve style mappers each get identity plus plain property interfaces, in the order
        ' style, font, then font pattern.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcCurveStyle)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcCurveStyle, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcCurveStyleFont)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcCurveStyleFont, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcCurveStyleFontPattern)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcCurveStyleFontPattern, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcDirection gets no unit references, unlike VectorDirection, whose Orientation
        ' attribute is linked to units.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcDirection)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcDirection, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcOrganization gets property interfaces only. The shared organizationId is not
        ' passed here; it goes only to the code-class and entity container calls.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcOrganization)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcOrganization, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcOwnerHistory is not given modificationId or revisionId, although those are
        ' passed to the classification mapper's property call.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcOwnerHistory)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcOwnerHistory, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPerson)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPerson, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcPersonAndOrganization is tagged on its own, separately from the person and
        ' organization mappers, with its own identity key.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPersonAndOrganization)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPersonAndOrganization, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPlacement)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPlacement, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPlanarExtent)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPlanarExtent, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' The presentation layer and presentation style mappers run in four consecutive blocks
        ' with identical structure, each adding one identity and one plain property call.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPresentationLayerAssignment)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPresentationLayerAssignment, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPresentationLayerWithStyle)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPresentationLayerWithStyle, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPresentationStyleAssignment)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPresentationStyleAssignment, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcPresentationStyleAssignmentWithList)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcPresentationStyleAssignmentWithList, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcRelAssociates and MapperIfcRelDefines get property interfaces only, not the
        ' reference interfaces given to the relation tables near the top.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcRelAssociates)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcRelAssociates, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcRelDefines)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcRelDefines, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcSIUnit)
        ' The SI unit mapper adds three things after its identity: property interfaces with
        ' modificationId, then two unit references.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcSIUnit, cube))
        ' Only modificationId is passed to the property interface helper here, while the
        ' classification mapper also passes revisionId.
        AddPropertyInterfacesToTable(ifcTable, ifcTable.Name, modificationId)
        ' The attribute argument here is the ModificationTime text id, the same text id that
        ' modificationId is fetched from at the top. Both calls pass it; only the second ends with
        ' UnitType.SIPrefix.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.ModificationTime, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        ' This second SI unit mapper call is identical to the one above except for its last
        ' argument. Both use TextIDs.UnitType as the property, not DimensionExponents or SIPrefix
        ' as the project and point tables do.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.ModificationTime, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ' MapperIfcStyledItem returns to the plain pattern between the SI unit and style model
        ' exceptions.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcStyledItem)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcStyledItem, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcStyleModel)
        ' The style model mapper's identity is added before its entity container call, in the same
        ' order as the representation tables.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcStyleModel, cube))
        ' StyleModel is the only mapper table that gets the entity container interface. It passes
        ' seven identities, including roleId and globalId. They are given in a different order
        ' from the representation calls above, so check the helper's parameter list before
        ' reordering or adding to them.
        AddEntityContainerInterfaceToTable(model, ifcTable, ifcTable.Name, symbolId, boundaryId, modificationId, organizationId, roleId, revisionId, globalId)

        ' The surface style mappers that follow, from SurfaceStyle to SurfaceStyleWithTextures,
        ' all use the plain one-argument property call.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcSurfaceStyle)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcSurfaceStyle, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcSurfaceStyleRefraction)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcSurfaceStyleRefraction, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcSurfaceStyleRendering)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcSurfaceStyleRendering, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' MapperIfcSurfaceStyleShading gets identity and property interfaces only, like its
        ' neighbours.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcSurfaceStyleShading)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcSurfaceStyleShading, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcSurfaceStyleWithTextures)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcSurfaceStyleWithTextures, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' The two text style mappers close the MapperIfc group with the plain pattern.
        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcTextStyle)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcTextStyle, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MapperIfcTextStyleFontModel)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MapperIfcTextStyleFontModel, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ' The file-section, transfer-action property set and DtarMapper tables get property
        ' interfaces only. DesignTransferActionRelationships itself got reference interfaces
        ' instead.
        ifcTable = model.Tables(Constants.IfcTableIds.StepPhysicalFileDataSections)
        ' StepPhysicalFileDataSections gets its identity and the one-argument property call.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.StepPhysicalFileDataSections, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.DesignTransferActionRelationshipsPropertySet)
        ' The property set table for design transfer actions uses property interfaces, while its
        ' parent table near the top used reference interfaces.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DesignTransferActionRelationshipsPropertySet, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.DtarMapper)
        ' DtarMapper is the last table to get any interface helper. Every block after it uses only
        ' identities, unit references and triggers.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DtarMapper, cube))
        AddPropertyInterfacesToTable(ifcTable)

        ifcTable = model.Tables(Constants.IfcTableIds.MeasureValue)
        ' MeasureValue opens the measure and unit tables. From here to the end, no interface
        ' helper is called.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MeasureValue, cube))
        ' Measure tables link their Value attribute to units with a pair of calls. The first ends
        ' with UnitType.Undefined and the second with UnitType.SIPrefix. Dropping either call
        ' leaves that variant unregistered for the table. The same pair recurs in every measure
        ' block below that has a Value unit reference.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        ' Together with the call above, this gives a measure table two unit references. A measure
        ' block with a trigger therefore adds four items: one identity, two unit references and
        ' one trigger.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        ' Measure tables with a Definition trigger all use this form. UnitType and Definition sit
        ' on the table, Type is the key, and matching is done against TypesTable through its name
        ' column and supertype flag column. In each block the trigger comes after both unit
        ' references.
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ' The LengthUnit lookup result is tested before use. Its block adds one identity and one
        ' trigger when the table exists, and nothing when it does not.
        ifcTable = model.Tables(Constants.IfcTableIds.LengthUnit)
        ' LengthUnit is the only table whose lookup is checked against Nothing. When it is absent,
        ' its identity and BaseUnit trigger are skipped and the method carries on. Every other
        ' block uses its lookup result directly, so all of those tables must already be in the
        ' model when this runs.
        If ifcTable IsNot Nothing Then
            ' Inside the guard, the identity is added before the BaseUnit trigger. This is the
            ' opposite of the later BaseUnit-triggered unit tables, which attach the trigger
            ' first.
            ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LengthUnit, cube))
            ' This trigger links BaseUnit to UnitType through EntityName and looks up
            ' PropertiesTable by its table and column columns. The same trigger is used for
            ' SectionModulusUnit, VaporPermeabilityUnit, WarpingConstantUnit and
            ' WarpingMomentUnit.
            AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.BaseUnit, TextIDs.UnitType, Constants.IfcTextIds.EntityName, Constants.IfcTableIds.PropertiesTable, Constants.IfcColumnIds.PropertiesTableIfcTable, Constants.IfcColumnIds.PropertiesTableIfcColumn)
        End If

        ' The base unit tables from here through PlaneAngleUnit get their identity only, with the
        ' exception of VolumeUnit. Unlike LengthUnit, none of them carries a BaseUnit trigger.
        ifcTable = model.Tables(Constants.IfcTableIds.MassUnit)
        ' MassUnit and the base unit tables after it are each tagged with a single identity and
        ' get no unit reference or trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MassUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.TimeUnit)
        ' TimeUnit is a separate table from TimeMeasure, which appears much later with a full unit
        ' pair and Definition trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TimeUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricCurrentUnit)
        ' ElectricCurrentUnit gets its identity only. ElectricCurrentMeasure, further down, gets a
        ' unit pair and trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricCurrentUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ThermodynamicTemperatureUnit)
        ' ThermodynamicTemperatureUnit is tagged with its identity and nothing else.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ThermodynamicTemperatureUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.AmountOfSubstanceUnit)
        ' AmountOfSubstanceUnit gets its identity here; its measure table is tagged separately
        ' below.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AmountOfSubstanceUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.LuminousIntensityUnit)
        ' LuminousIntensityUnit is tagged here and again further down. Both blocks look up the
        ' same IfcTableIds key and add the same TextIDs identity, so the table receives that
        ' identity twice, and what that does depends on Identities.Add.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LuminousIntensityUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.AreaUnit)
        ' AreaUnit gets its identity only; AreaMeasure later gets the unit pair and trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AreaUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.VolumeUnit)
        ' VolumeUnit adds five items in total: the table identity, a column identity, one trigger
        ' and two unit references.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.VolumeUnit, cube))
        ' The VolumeUnit table's VectorTableName column gets the same VolumeUnit identity as the
        ' table itself. No other unit table tags a column this way. The column lookup result is
        ' used without a check, so the column must exist.
        ifcTable.Columns(Constants.IfcColumnIds.VectorTableName).Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.VolumeUnit, cube))
        ' This is the only trigger here built with AddTriggerToAttribute rather than
        ' AddTriggerToAttributeAndProperty. It keys EntityName to TypeOfMeasuredValue and reads
        ' the TypesTable value column. The measure tables read the supertype flag column instead.
        AddTriggerToAttribute(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.EntityName, Constants.IfcTextIds.TypeOfMeasuredValue, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableValue)
        ' VolumeUnit gets two unit references. ConversionFactor is linked through NamedBaseUnit,
        ' and BaseUnit through EntityName. Both end with the VolumeUnit text id where the measure
        ' tables pass UnitType values.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.ConversionFactor, TextIDs.UnitType, TextIDs.NamedBaseUnit, TextIDs.VolumeUnit)
        ' Unlike the ConversionFactor call above, the second-to-last argument here is
        ' Constants.IfcTextIds.EntityName rather than TextIDs.NamedBaseUnit, so the two references
        ' differ in both attribute and that argument.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.BaseUnit, TextIDs.UnitType, Constants.IfcTextIds.EntityName, TextIDs.VolumeUnit)

        ifcTable = model.Tables(Constants.IfcTableIds.PlaneAngleUnit)
        ' PlaneAngleUnit is the last base unit table tagged with its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PlaneAngleUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.AbsorbedDoseMeasure)
        ' AbsorbedDoseMeasure gets the Value pair but no trigger, so it adds three items: one
        ' identity and two unit references.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AbsorbedDoseMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        ' The SIPrefix call follows the Undefined call, the same order as in every other measure
        ' block.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ' Derived unit tables like this one get their identity only. Of the unit tables, only
        ' LengthUnit, VolumeUnit, AccelerationUnit and the SectionModulus, VaporPermeability,
        ' WarpingConstant and WarpingMoment units get more than that.
        ifcTable = model.Tables(Constants.IfcTableIds.AbsorbedDoseUnit)
        ' AbsorbedDoseUnit gets only its identity. The measure table above gets all the unit
        ' references for this pair.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AbsorbedDoseUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.AccelerationUnit)
        ' AccelerationUnit's ConversionFactor reference ends with TextIDs.AccelerationUnit, in the
        ' same way VolumeUnit's references end with TextIDs.VolumeUnit.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AccelerationUnit, cube))
        ' AccelerationUnit is the only unit table apart from VolumeUnit that gets a
        ' ConversionFactor reference. It has no BaseUnit reference.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.ConversionFactor, TextIDs.UnitType, TextIDs.NamedBaseUnit, TextIDs.AccelerationUnit)

        ifcTable = model.Tables(Constants.IfcTableIds.AccelerationMeasure)
        ' AccelerationMeasure gets the Value pair and no Definition trigger, for three items in
        ' total.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AccelerationMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.AmountOfSubstanceMeasure)
        ' AmountOfSubstanceMeasure gets only the identity and Value pair.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AmountOfSubstanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.AngularVelocityUnit)
        ' AngularVelocityUnit is tagged before its measure table. The order within such a pair
        ' does not matter to the code here, because each block touches only its own table.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AngularVelocityUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.AngularVelocityMeasure)
        ' AngularVelocityMeasure adds five items: one identity and four unit references. That is
        ' the most unit references any single table receives in this method.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AngularVelocityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        ' AngularVelocityMeasure has a second unit attribute, ValueUnits, so it makes four calls.
        ' Both attributes are first registered with UnitType.Undefined and then both with
        ' UnitType.SIPrefix. It gets no Definition trigger.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.ValueUnits, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        ' This call belongs with the first Value call, but it is placed after the ValueUnits
        ' Undefined call. Keep all Undefined calls ahead of the SIPrefix calls if you edit this
        ' block.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        ' This is the last of the four AngularVelocityMeasure references: ValueUnits with
        ' SIPrefix.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.ValueUnits, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.AreaMeasure)
        ' AreaMeasure takes the full measure form: identity, Value pair, then the Definition
        ' trigger. That makes four items.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.AreaMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.CompoundPlaneAngleMeasure)
        ' CompoundPlaneAngleMeasure gets no unit references, even though its unit table exists
        ' right below.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CompoundPlaneAngleMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.CompoundPlaneAngleUnit)
        ' CompoundPlaneAngleUnit gets its identity only, like its measure table.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CompoundPlaneAngleUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ContextDependentMeasure)
        ' ContextDependentMeasure gets the Value pair without a trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ContextDependentMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ' CountMeasure gets its identity only, with no unit reference or trigger. The same holds
        ' for the CompoundPlaneAngle, IntegerCountRate, Integer, PH, ParameterValue, PlaneAngle,
        ' Ratio and Severity tables.
        ifcTable = model.Tables(Constants.IfcTableIds.CountMeasure)
        ' CountMeasure is tagged, but it has no Value unit reference and no Definition trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CountMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.CurvatureMeasure)
        ' CurvatureMeasure gets the Value pair only, and its unit table follows immediately.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CurvatureMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.CurvatureUnit)
        ' CurvatureUnit gets only its identity.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.CurvatureUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.DoseEquivalentMeasure)
        ' DoseEquivalentMeasure gets the Value pair without a trigger, just like
        ' AbsorbedDoseMeasure.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DoseEquivalentMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.DoseEquivalentUnit)
        ' DoseEquivalentUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DoseEquivalentUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.DynamicViscosityMeasure)
        ' DynamicViscosityMeasure gets the full form of four items. The trigger's arguments are
        ' identical for every measure block that has one; only the table and name change.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DynamicViscosityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricCapacitanceMeasure)
        ' ElectricCapacitanceMeasure starts a run of electric measure tables. Each of them
        ' receives the full four-item form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricCapacitanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricChargeMeasure)
        ' ElectricChargeMeasure gets the full measure form; its unit table comes right after.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricChargeMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricChargeUnit)
        ' ElectricChargeUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricChargeUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricConductanceMeasure)
        ' ElectricConductanceMeasure gets identity, Value pair and trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricConductanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricCurrentMeasure)
        ' ElectricCurrentMeasure gets the full form, while ElectricCurrentUnit above got its
        ' identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricCurrentMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ElectricVoltageMeasure)
        ' ElectricVoltageMeasure gets the full four-item form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ElectricVoltageMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.EnergyMeasure)
        ' EnergyMeasure gets the full four-item form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.EnergyMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ' ForceMeasure has the Value unit pair but no Definition trigger. The AbsorbedDose,
        ' Acceleration, AmountOfSubstance, AngularVelocity, ContextDependent, Curvature,
        ' DoseEquivalent, LinearStiffness and ReinforcementModulus measures are handled the same
        ' way.
        ifcTable = model.Tables(Constants.IfcTableIds.ForceMeasure)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ForceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.ForceUnit)
        ' ForceUnit gets its identity only, after its measure table.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ForceUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.FrequencyMeasure)
        ' FrequencyMeasure gets the full form with the Definition trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.FrequencyMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.HeatFluxDensityMeasure)
        ' HeatFluxDensityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.HeatFluxDensityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.IlluminanceMeasure)
        ' IlluminanceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.IlluminanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.InductanceMeasure)
        ' InductanceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.InductanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.IntegerCountRateMeasure)
        ' IntegerCountRateMeasure gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.IntegerCountRateMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.IonConcentrationMeasure)
        ' IonConcentrationMeasure gets the full form with the trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.IonConcentrationMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.IntegerMeasure)
        ' IntegerMeasure gets its identity only, and it sits between two full-form measure blocks.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.IntegerMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.IrradianceMeasure)
        ' IrradianceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.IrradianceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.KinematicViscosityMeasure)
        ' KinematicViscosityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.KinematicViscosityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.LinearForceMeasure)
        ' LinearForceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LinearForceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.LinearMomentUnit)
        ' LinearMomentUnit gets its identity only, and there is no linear moment measure table in
        ' this method.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LinearMomentUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.LinearStiffnessUnit)
        ' LinearStiffnessUnit is tagged before its measure table, which gets the Value pair but no
        ' trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LinearStiffnessUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.LinearStiffnessMeasure)
        ' LinearStiffnessMeasure adds three items: identity and the Value pair.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LinearStiffnessMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.LuminousFluxMeasure)
        ' LuminousFluxMeasure gets the full form, and its unit table follows.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LuminousFluxMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.LuminousFluxUnit)
        ' LuminousFluxUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LuminousFluxUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.LuminousIntensityMeasure)
        ' LuminousIntensityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LuminousIntensityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.LuminousIntensityUnit)
        ' This second LuminousIntensityUnit block repeats the lookup and identity from the base
        ' unit group above. Removing either block leaves the table tagged once.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.LuminousIntensityUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.MagneticFluxMeasure)
        ' MagneticFluxMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MagneticFluxMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.MagneticFluxDensityMeasure)
        ' MagneticFluxDensityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MagneticFluxDensityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.MassDensityMeasure)
        ' MassDensityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MassDensityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.MassFlowRateMeasure)
        ' MassFlowRateMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MassFlowRateMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.MolecularWeightUnit)
        ' MolecularWeightUnit is tagged here, ahead of MoistureDiffusityMeasure. Its own measure
        ' table comes two blocks later.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MolecularWeightUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.MoistureDiffusityMeasure)
        ' MoistureDiffusityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MoistureDiffusityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.MolecularWeightMeasure)
        ' MolecularWeightMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MolecularWeightMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.MoistureDiffusityUnit)
        ' MoistureDiffusityUnit, MoistureUnit, MomentUnit and MonetaryUnit are each tagged with
        ' their identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MoistureDiffusityUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.MoistureUnit)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MoistureUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.MomentUnit)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MomentUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.MonetaryUnit)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MonetaryUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.NormalisedRatioMeasure)
        ' NormalisedRatioMeasure adds three items: identity and two Dimensionless unit references.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.NormalisedRatioMeasure, cube))
        ' NormalisedRatioMeasure is the only table whose unit references use
        ' UnitType.Dimensionless, in place of Undefined, in both calls. It uses the
        ' VectorTableName column id as the attribute instead of Value and has no Definition
        ' trigger.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcColumnIds.VectorTableName, TextIDs.UnitType, UnitType.Dimensionless, UnitType.Dimensionless)
        ' The second call keeps Dimensionless in the second-to-last position and changes only the
        ' last argument to SIPrefix.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcColumnIds.VectorTableName, TextIDs.UnitType, UnitType.Dimensionless, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.NumericMeasure)
        ' NumericMeasure adds four items: identity, two unit references on VectorTableName, and
        ' the Definition trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.NumericMeasure, cube))
        ' NumericMeasure also uses the VectorTableName column id as the attribute, but with
        ' UnitType.Undefined, and unlike NormalisedRatioMeasure it gets the Definition trigger.
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcColumnIds.VectorTableName, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcColumnIds.VectorTableName, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        ' The trigger is identical to the measure tables keyed by Value. Only the unit references
        ' use a different attribute.
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.PHMeasure)
        ' PHMeasure and ParameterValue get their identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PHMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ParameterValue)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ParameterValue, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.PlanarForceMeasure)
        ' PlanarForceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PlanarForceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.PlanarForceUnit)
        ' PlanarForceUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PlanarForceUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.PlaneAngleMeasure)
        ' PlaneAngleMeasure gets its identity only, while PositivePlaneAngleMeasure just below
        ' gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PlaneAngleMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.PositivePlaneAngleMeasure)
        ' PositivePlaneAngleMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PositivePlaneAngleMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.PositiveLengthMeasure)
        ' PositiveLengthMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PositiveLengthMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.PowerMeasure)
        ' PowerMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PowerMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.PrefixUnit)
        ' PrefixUnit gets its identity only, with no unit reference or trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PrefixUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.PressureMeasure)
        ' PressureMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PressureMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.PressureUnit)
        ' PressureUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.PressureUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.RadioActivityMeasure)
        ' RadioActivityMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RadioActivityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.RadioActivityUnit)
        ' RadioActivityUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RadioActivityUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.RatioMeasure)
        ' RatioMeasure gets its identity only. It is separate from the earlier Ratio table, which
        ' got element interfaces.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RatioMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ReinforcementModulusUnit)
        ' ReinforcementModulusUnit is tagged before its measure table.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ReinforcementModulusUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ReinforcementModulusMeasure)
        ' ReinforcementModulusMeasure gets the Value pair and no trigger, for three items.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ReinforcementModulusMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)

        ifcTable = model.Tables(Constants.IfcTableIds.RotationalFrequencyUnit)
        ' RotationalFrequencyUnit is tagged before its measure table, which gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RotationalFrequencyUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.RotationalFrequencyMeasure)
        ' RotationalFrequencyMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.RotationalFrequencyMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ShearModulusMeasure)
        ' ShearModulusMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ShearModulusMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ShearModulusUnit)
        ' ShearModulusUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ShearModulusUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.SolidAngleMeasure)
        ' SolidAngleMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SolidAngleMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.SectionModulusUnit)
        ' For SectionModulusUnit the BaseUnit trigger is attached before the table identity.
        ' LengthUnit does these in the opposite order. VaporPermeabilityUnit, WarpingConstantUnit
        ' and WarpingMomentUnit follow the order used here.
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.BaseUnit, TextIDs.UnitType, Constants.IfcTextIds.EntityName, Constants.IfcTableIds.PropertiesTable, Constants.IfcColumnIds.PropertiesTableIfcTable, Constants.IfcColumnIds.PropertiesTableIfcColumn)
        ' The SectionModulusUnit identity is added after the trigger. The table ends with the same
        ' two items as LengthUnit, only in the opposite order.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SectionModulusUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.SectionModulusMeasure)
        ' SectionModulusMeasure gets the full form, while its unit table above carries the
        ' BaseUnit trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SectionModulusMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.SeverityMeasure)
        ' SeverityMeasure and SeverityUnit get their identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SeverityMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.SeverityUnit)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SeverityUnit, cube))

        ' SpecularExponent, SpecularRoughness, SpecularRoughnessMeasure, Text and Truth get their
        ' identity only.
        ifcTable = model.Tables(Constants.IfcTableIds.SpecularExponent)
        ' SpecularExponent starts the identity-only run that also covers the specular roughness
        ' tables.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SpecularExponent, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.SpecularRoughness)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SpecularRoughness, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.SpecularRoughnessMeasure)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.SpecularRoughnessMeasure, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.TemperatureGradientMeasure)
        ' TemperatureGradientMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TemperatureGradientMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.TemperatureGradientUnit)
        ' TemperatureGradientUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TemperatureGradientUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.TemperatureRateOfChangeMeasure)
        ' TemperatureRateOfChangeMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TemperatureRateOfChangeMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.TemperatureRateOfChangeUnit)
        ' TemperatureRateOfChangeUnit gets its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TemperatureRateOfChangeUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.Text)
        ' Text and Truth get their identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Text, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.Truth)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.Truth, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.ThermalAdmittanceMeasure)
        ' The five thermal measure tables from here each receive the full four-item form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ThermalAdmittanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ThermalConductanceMeasure)
        ' ThermalConductanceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ThermalConductanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ThermalExpansionCoefficientMeasure)
        ' ThermalExpansionCoefficientMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ThermalExpansionCoefficientMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ThermalTransmittanceMeasure)
        ' ThermalTransmittanceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ThermalTransmittanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.ThermalResistanceMeasure)
        ' ThermalResistanceMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.ThermalResistanceMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.TimeMeasure)
        ' TimeMeasure gets the full form, while TimeUnit near the top got its identity only.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TimeMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.TorqueMeasure)
        ' TorqueMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.TorqueMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.VaporPermeabilityMeasure)
        ' VaporPermeabilityMeasure gets the full form. Its unit table next carries the BaseUnit
        ' trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.VaporPermeabilityMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.VaporPermeabilityUnit)
        ' The same BaseUnit trigger as for SectionModulusUnit, again attached before the identity.
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.BaseUnit, TextIDs.UnitType, Constants.IfcTextIds.EntityName, Constants.IfcTableIds.PropertiesTable, Constants.IfcColumnIds.PropertiesTableIfcTable, Constants.IfcColumnIds.PropertiesTableIfcColumn)
        ' The identity comes after the trigger, as for SectionModulusUnit.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.VaporPermeabilityUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.VolumetricFlowRateMeasure)
        ' VolumetricFlowRateMeasure gets the full form, with no link to the VolumeUnit references
        ' above.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.VolumetricFlowRateMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.WarpingConstantMeasure)
        ' WarpingConstantMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.WarpingConstantMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.WarpingConstantUnit)
        ' The trigger comes before the identity, as for the other BaseUnit-triggered units after
        ' LengthUnit.
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.BaseUnit, TextIDs.UnitType, Constants.IfcTextIds.EntityName, Constants.IfcTableIds.PropertiesTable, Constants.IfcColumnIds.PropertiesTableIfcTable, Constants.IfcColumnIds.PropertiesTableIfcColumn)
        ' The WarpingConstantUnit identity follows its trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.WarpingConstantUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.WarpingMomentMeasure)
        ' WarpingMomentMeasure gets the full form.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.WarpingMomentMeasure, cube))
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.Undefined)
        AddUnitReferenceByAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.Value, TextIDs.UnitType, UnitType.Undefined, UnitType.SIPrefix)
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, TextIDs.UnitType, TextIDs.Definition, Constants.IfcTextIds.Type, Constants.IfcTableIds.TypesTable, Constants.IfcColumnIds.TypesTableName, Constants.IfcColumnIds.TypesTableIsSupertype)

        ifcTable = model.Tables(Constants.IfcTableIds.WarpingMomentUnit)
        ' Same BaseUnit trigger and order as the warping constant unit above.
        AddTriggerToAttributeAndProperty(model, ifcTable, ifcTable.Name, Constants.IfcTextIds.BaseUnit, TextIDs.UnitType, Constants.IfcTextIds.EntityName, Constants.IfcTableIds.PropertiesTable, Constants.IfcColumnIds.PropertiesTableIfcTable, Constants.IfcColumnIds.PropertiesTableIfcColumn)
        ' WarpingMomentUnit is the last table in the method with a BaseUnit trigger.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.WarpingMomentUnit, cube))

        ' The compound time unit tables get their identity only.
        ifcTable = model.Tables(Constants.IfcTableIds.MinuteSecondUnit)
        ' MinuteSecondUnit, HourMinuteUnit and DayHourUnit are tagged last, and nothing in the
        ' method depends on them running after the other tables.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.MinuteSecondUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.HourMinuteUnit)
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.HourMinuteUnit, cube))

        ifcTable = model.Tables(Constants.IfcTableIds.DayHourUnit)
        ' DayHourUnit is the final table. Nothing runs after it in this method, so its identity is
        ' the last change made to the model here.
        ifcTable.Identities.Add(Libraries.DC.Identities.GetIdentity(TextIDs.DayHourUnit, cube))
    End Sub

End Class
End Namespace
