Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identifiers
Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications
    ''' <summary>
    ''' Builds the whole inheritance-hierarchy classification in one pass: one root from
    ''' Classifications.Add, 238 classifications beneath it from
    ''' GetInheritanceHierarchyClassification, and then 556 AddClassificationToTable calls that pair
    ''' a looked-up string with one of those classifications. NoInlining stops the JIT from inlining
    ''' this method into a caller, so it always runs as its own frame and shows up by this name in
    ''' stack traces and profiles.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub AddInheritanceHierarchyClassification(ByVal model As DataModel.Model)
#Region "type"

        ' All 239 locals are declared here with no initializer, so each holds Nothing until its
        ' one assignment below. Every variable is assigned exactly once, and none is reassigned.
        ' The assignment order matters: a variable passed as the last argument before its own
        ' assignment line would pass Nothing instead of a classification. When adding a node,
        ' declare it here, assign it below its intended parent, and only then use it as a parent
        ' or table target.
        Dim system As Identification.SemanticClassification
        ' Declaration order has no effect in Visual Basic. Only the order of the assignment
        ' statements further down decides whether a parent already holds a classification when a
        ' child names it.
        Dim hrPropertyTypes As Identification.SemanticClassification
        ' hrPremissionTypes is a direct child of the root. It is unrelated in the tree to
        ' hrPremissionType_AccessPermit, hrPremissionType_AccessRequest and
        ' hrPremissionType_Default, which form a separate group deep under hrMemberType_Stud.
        Dim hrPremissionTypes As Identification.SemanticClassification
        ' hrProductTypes and hrProductType_Default are both placed directly under the root.
        ' Neither is the parent of the other, and each has its own table entries.
        Dim hrProductTypes As Identification.SemanticClassification
        Dim hrProductType_Default As Identification.SemanticClassification
        Dim hrSpatialZoneTypes As Identification.SemanticClassification
        Dim hrSpatialZoneType_Default As Identification.SemanticClassification
        ' The construction-equipment pair stays flat: both nodes hang from the root, and neither
        ' is ever passed as a parent.
        Dim hrConstructionEquipmentResourceTypes As Identification.SemanticClassification
        Dim hrConstructionEquipmentResourceType_Default As Identification.SemanticClassification
        ' hrConstructionProductResourceTypes gets one table entry and no children. Its _Default
        ' partner, not this node, is the one that receives a child.
        Dim hrConstructionProductResourceTypes As Identification.SemanticClassification
        Dim hrConstructionProductResourceType_Default As Identification.SemanticClassification
        Dim hrMoldTypes As Identification.SemanticClassification
        Dim hrMoldType_Default As Identification.SemanticClassification
        Dim hrTaskTypes As Identification.SemanticClassification
        Dim hrTaskType_Default As Identification.SemanticClassification
        ' hrWallTypes and hrWallType_Default are plain root children with one entry each. The four
        ' wall variants that take table entries live under hrWallSubtypes instead.
        Dim hrWallTypes As Identification.SemanticClassification
        Dim hrWallType_Default As Identification.SemanticClassification
        ' hrCurtainWallTypes has no children. The curtain-wall variants and
        ' hrCurtainWallType_NotDefined are separate root children, not nodes beneath it.
        Dim hrCurtainWallTypes As Identification.SemanticClassification
        Dim hrCurtainWallType_Default As Identification.SemanticClassification
        ' hrDoorTypes has one child, hrDoorType_Default. The larger door subtree starts at
        ' hrDoorType_Door, which hangs from the root and not from this node.
        Dim hrDoorTypes As Identification.SemanticClassification
        Dim hrDoorType_Default As Identification.SemanticClassification
        ' hrWindowTypes is never passed as a parent. hrWindowType_Window and hrWindowType_Skylight
        ' sit under hrDoorType_Opening, and hrWindowType_NotDefined is another root child.
        Dim hrWindowTypes As Identification.SemanticClassification
        Dim hrWindowType_Default As Identification.SemanticClassification
        Dim hrBeamTypes As Identification.SemanticClassification
        Dim hrBeamType_Default As Identification.SemanticClassification
        ' hrColumnTypes has no children. hrColumnType_Column hangs from hrMemberType_Beam, while
        ' hrColumnType_NotDefined and hrColumnType_UserDefined are root children of their own.
        Dim hrColumnTypes As Identification.SemanticClassification
        Dim hrColumnType_Default As Identification.SemanticClassification
        ' hrMemberTypes has no children. Every hrMemberType_ variable declared below is built
        ' under the root or under another variant, never under this node.
        Dim hrMemberTypes As Identification.SemanticClassification
        Dim hrMemberType_Default As Identification.SemanticClassification
        ' hrPlateTypes has no children either. The hrPlateType_ variants hang from
        ' hrMemberType_Stud, hrPlateType_Cladding_Panel or hrSlabType_Standard.
        Dim hrPlateTypes As Identification.SemanticClassification
        Dim hrPlateType_Default As Identification.SemanticClassification
        ' hrSlabTypes is never a parent. hrSlabType_Floor_slab sits under a ramp-flight node, and
        ' hrSlabType_Standard and hrSlabType_Pavement sit under hrMemberType_Stiffener.
        Dim hrSlabTypes As Identification.SemanticClassification
        Dim hrSlabType_Default As Identification.SemanticClassification
        ' Apart from hrRoofType_Default, every hrRoofType_ variant is built inside the
        ' hrMemberType_Stud subtree, except hrRoofType_Hippedgableroof, which sits under
        ' hrCladdingTypes.
        Dim hrRoofTypes As Identification.SemanticClassification
        Dim hrRoofType_Default As Identification.SemanticClassification
        ' hrCoveringTypes and its _Default are root children. Of the nine other covering nodes,
        ' six sit under hrSlabType_Pavement, two under hrMemberType_Stud, and
        ' hrCoveringType_Sleeving under the root.
        Dim hrCoveringTypes As Identification.SemanticClassification
        Dim hrCoveringType_Default As Identification.SemanticClassification
        ' The stair nodes are split. hrStairTypes and hrStairType_Default hang from the root,
        ' while hrStairType_SpiralStair and hrStairType_FreeformStair hang from hrMemberType_Stud.
        Dim hrStairTypes As Identification.SemanticClassification
        Dim hrStairType_Default As Identification.SemanticClassification
        ' Railing nodes are scattered. hrRailingTypes, hrRailingType_Default and
        ' hrRailingType_NotDefined hang from the root, hrRailingType_Guardrail from
        ' hrPremissionType_AccessPermit, and hrRailingType_Handrail from hrMeasureWithUnit.
        Dim hrRailingTypes As Identification.SemanticClassification
        Dim hrRailingType_Default As Identification.SemanticClassification
        ' hrRampTypes and hrRampType_Default are root children. hrRampType_Ramp_Curved and
        ' hrRampType_TwoStraightRun are nested under hrCladdingTypes and hrGroupTypes
        ' respectively.
        Dim hrRampTypes As Identification.SemanticClassification
        Dim hrRampType_Default As Identification.SemanticClassification
        ' hrRampFlightTypes is never a parent. Its seven variants other than _Default are spread
        ' over hrMemberType_Stud, hrRampFlightType_Ramp_Spiral, hrCladdingTypes, hrGroupTypes and
        ' hrPropertyListValue.
        Dim hrRampFlightTypes As Identification.SemanticClassification
        Dim hrRampFlightType_Default As Identification.SemanticClassification
        ' hrProjectOrderTypes and its _Default are root children. hrProjectOrderType_Variation
        ' sits in a different branch, under hrConstructionResourceType_Default.
        Dim hrProjectOrderTypes As Identification.SemanticClassification
        Dim hrProjectOrderType_Default As Identification.SemanticClassification
        Dim hrSubContractResourceTypes As Identification.SemanticClassification
        Dim hrSubContractResourceType_Default As Identification.SemanticClassification
        Dim hrLaborResourceTypes As Identification.SemanticClassification
        Dim hrLaborResourceType_Default As Identification.SemanticClassification
        ' hrWorkTypes is unrelated to hrWorkType_NotDefined. The latter is a separate root child
        ' that anchors a large subtree of its own.
        Dim hrWorkTypes As Identification.SemanticClassification
        Dim hrWorkType_Default As Identification.SemanticClassification
        Dim hrWorkTaskTypes As Identification.SemanticClassification
        Dim hrWorkTaskType_Default As Identification.SemanticClassification
        ' hrZoneTypes is a root child. hrZoneType_Standard and hrZoneType_NotDefined sit deep in
        ' other branches, under hrPlateType_Standard and hrRatioMeasure.
        Dim hrZoneTypes As Identification.SemanticClassification
        Dim hrZoneType_Default As Identification.SemanticClassification
        Dim hrSpaceTypes As Identification.SemanticClassification
        Dim hrSpaceType_Default As Identification.SemanticClassification
        Dim hrSpaceType_NotDefined As Identification.SemanticClassification
        ' Of hrOpeningElementTypes, hrOpeningElementType_Default and hrOpeningElementType_Opening,
        ' only the last is ever passed as a parent.
        Dim hrOpeningElementTypes As Identification.SemanticClassification
        Dim hrOpeningElementType_Default As Identification.SemanticClassification
        Dim hrOpeningElementType_Opening As Identification.SemanticClassification
        Dim hrOpeningElementType_Shaft As Identification.SemanticClassification
        ' hrWallSubtypes is a different node from hrWallTypes. Both hang from the root, but only
        ' hrWallSubtypes has children.
        Dim hrWallSubtypes As Identification.SemanticClassification
        Dim hrWallType_Elementedwall As Identification.SemanticClassification
        Dim hrWallType_Solidwall As Identification.SemanticClassification
        Dim hrWallType_Plumbingwall As Identification.SemanticClassification
        Dim hrWallType_Elevatorshaftwall As Identification.SemanticClassification
        ' hrCurtainWallType_Solidwall and hrWallType_Solidwall are separate nodes, one and two
        ' levels below the root. Passing the wrong variable to a table call files the string in
        ' the other branch.
        Dim hrCurtainWallType_Solidwall As Identification.SemanticClassification
        Dim hrCurtainWallType_Polygonalwall As Identification.SemanticClassification
        Dim hrCurtainWallType_Shearwall As Identification.SemanticClassification
        Dim hrCurtainWallType_Elevatorshaftwall As Identification.SemanticClassification
        ' hrDoorType_Door heads the door subtree: three children, and three grandchildren through
        ' hrDoorType_Opening.
        Dim hrDoorType_Door As Identification.SemanticClassification
        Dim hrDoorType_Gate As Identification.SemanticClassification
        Dim hrDoorType_Trapdoor As Identification.SemanticClassification
        ' hrDoorType_Opening is both the parent of three nodes and the busiest door target in the
        ' table, with twelve strings.
        Dim hrDoorType_Opening As Identification.SemanticClassification
        Dim hrWindowType_Window As Identification.SemanticClassification
        Dim hrWindowType_Skylight As Identification.SemanticClassification
        ' hrOpeningType_Door is a child of hrDoorType_Opening. It is easy to confuse with that
        ' parent, and it has no tie to hrOpeningElementTypes.
        Dim hrOpeningType_Door As Identification.SemanticClassification
        Dim hrBeamType_Joist As Identification.SemanticClassification
        Dim hrBeamType_Lintel As Identification.SemanticClassification
        Dim hrMemberType_Brace As Identification.SemanticClassification
        Dim hrMemberType_Beam As Identification.SemanticClassification
        ' hrColumnType_Column is not placed under hrColumnTypes. Its parent is hrMemberType_Beam.
        Dim hrColumnType_Column As Identification.SemanticClassification
        Dim hrMemberType_Chord As Identification.SemanticClassification
        Dim hrMemberType_Collar As Identification.SemanticClassification
        Dim hrMemberType_Member As Identification.SemanticClassification
        Dim hrMemberType_Mullion As Identification.SemanticClassification
        Dim hrMemberType_Plate As Identification.SemanticClassification
        Dim hrMemberType_Post As Identification.SemanticClassification
        Dim hrMemberType_Purlin As Identification.SemanticClassification
        Dim hrMemberType_Truss As Identification.SemanticClassification
        Dim hrMemberType_Rafter As Identification.SemanticClassification
        Dim hrMemberType_Stringer As Identification.SemanticClassification
        Dim hrMemberType_Strut As Identification.SemanticClassification
        ' hrMemberType_Stiffener anchors a large nested block. hrMemberType_Stud,
        ' hrSlabType_Standard and hrSlabType_Pavement are its children, and most plate, roof,
        ' ramp-flight, stair and covering variants lie below them.
        Dim hrMemberType_Stiffener As Identification.SemanticClassification
        Dim hrMemberType_Stud As Identification.SemanticClassification
        Dim hrPlateType_Sheet As Identification.SemanticClassification
        Dim hrPlateType_Cladding_Panel As Identification.SemanticClassification
        Dim hrPlateType_Curtain_Panel As Identification.SemanticClassification
        ' hrPlateType_Shear_Panel, under hrPlateType_Cladding_Panel, is a different node from
        ' hrMemberType_Shear_Panel, which is declared further down and sits under
        ' hrRoofType_Mansardroof.
        Dim hrPlateType_Shear_Panel As Identification.SemanticClassification
        ' hrMemberType_Column, under hrMemberType_Stud, is a different node from
        ' hrColumnType_Column, under hrMemberType_Beam.
        Dim hrMemberType_Column As Identification.SemanticClassification
        Dim hrPlateType_Web As Identification.SemanticClassification
        Dim hrRoofType_Shedroof As Identification.SemanticClassification
        Dim hrRoofType_Hiproof As Identification.SemanticClassification
        Dim hrRoofType_Gableroof As Identification.SemanticClassification
        Dim hrRoofType_Butterflyroof As Identification.SemanticClassification
        Dim hrRoofType_Flatroof As Identification.SemanticClassification
        Dim hrRoofType_Mansardroof As Identification.SemanticClassification
        Dim hrMemberType_Shear_Panel As Identification.SemanticClassification
        ' hrPlateType_Curtain_Wall, a child of hrMemberType_Stud, is separate from
        ' hrPlateType_Curtain_Panel, a grandchild through hrPlateType_Cladding_Panel.
        Dim hrPlateType_Curtain_Wall As Identification.SemanticClassification
        Dim hrRampFlightType_Ramp_Double_Straight As Identification.SemanticClassification
        Dim hrRampFlightType_Ramp_Single_Straight As Identification.SemanticClassification
        Dim hrSlabType_Floor_slab As Identification.SemanticClassification
        Dim hrCoveringType_Roofing As Identification.SemanticClassification
        Dim hrCoveringType_Wrapping As Identification.SemanticClassification
        Dim hrStairType_SpiralStair As Identification.SemanticClassification
        Dim hrStairType_FreeformStair As Identification.SemanticClassification
        Dim hrRampFlightType_Ramp_Spiral As Identification.SemanticClassification
        Dim hrRampFlightType_Ramp_Freeform As Identification.SemanticClassification
        Dim hrStairFlightType_SpiralStairFlight As Identification.SemanticClassification
        Dim hrPremissionType_AccessPermit As Identification.SemanticClassification
        Dim hrRailingType_Guardrail As Identification.SemanticClassification
        Dim hrPremissionType_AccessRequest As Identification.SemanticClassification
        Dim hrPremissionType_Default As Identification.SemanticClassification
        Dim hrStairFlightType_Default As Identification.SemanticClassification
        Dim hrSlabType_Standard As Identification.SemanticClassification
        Dim hrPlateType_Standard As Identification.SemanticClassification
        Dim hrGroupType_Default As Identification.SemanticClassification
        Dim hrZoneType_Standard As Identification.SemanticClassification
        Dim hrMemberType_Pile As Identification.SemanticClassification
        Dim hrSlabType_Pavement As Identification.SemanticClassification
        Dim hrCoveringType_Standard As Identification.SemanticClassification
        Dim hrCoveringType_Ceiling As Identification.SemanticClassification
        Dim hrCoveringType_Flooring As Identification.SemanticClassification
        Dim hrCoveringType_Cladding As Identification.SemanticClassification
        Dim hrCoveringType_Insulation As Identification.SemanticClassification
        Dim hrCoveringType_Membrane As Identification.SemanticClassification
        Dim hrCoveringType_Sleeving As Identification.SemanticClassification
        Dim hrWorkType_NotDefined As Identification.SemanticClassification
        Dim hrSiteType_Default As Identification.SemanticClassification
        Dim hrConstructionResourceType_Default As Identification.SemanticClassification
        Dim hrPlacingType_Default As Identification.SemanticClassification
        Dim hrCompoundPlaneAngleMeasure As Identification.SemanticClassification
        ' The six hrProjectType_ nodes fall into two groups. Issue, Variation and Default lie
        ' within the hrConstructionResourceType_Default subtree, and Hold, Release and Complete
        ' lie within the hrRatioMeasure subtree.
        Dim hrProjectType_Issue As Identification.SemanticClassification
        Dim hrProjectOrderType_Variation As Identification.SemanticClassification
        Dim hrProjectType_Variation As Identification.SemanticClassification
        Dim hrProjectType_Default As Identification.SemanticClassification
        Dim hrResourceType_Default As Identification.SemanticClassification
        Dim hrPresentationStyleAssignment As Identification.SemanticClassification
        Dim hrSurfaceReinforcementAreaSystem As Identification.SemanticClassification
        Dim hrTextLiteral As Identification.SemanticClassification
        Dim hrMeasureWithUnit As Identification.SemanticClassification
        Dim hrRailingType_Handrail As Identification.SemanticClassification
        Dim hrBooleanExpression As Identification.SemanticClassification
        Dim hrTrimmedCurve As Identification.SemanticClassification
        Dim hrPropertySet As Identification.SemanticClassification
        Dim hrPriorRelationship As Identification.SemanticClassification
        Dim hrManifoldSolidBrepShapeRepresentation As Identification.SemanticClassification
        Dim hrProcessRelationship As Identification.SemanticClassification
        Dim hrProperty_Set_Template As Identification.SemanticClassification
        ' hrProperty_EnumeratedValue, with the underscore, and hrPropertyEnumeratedValue are
        ' separate nodes. The first lies under hrProperty_Set_Template, the second under
        ' hrZShapeProfileDef.
        Dim hrProperty_EnumeratedValue As Identification.SemanticClassification
        Dim hrElectricalDemandRelationship As Identification.SemanticClassification
        Dim hrMaterialConstituent As Identification.SemanticClassification
        Dim hrRepresentationContext As Identification.SemanticClassification
        Dim hrPriorRequirement As Identification.SemanticClassification
        Dim hrTextStyleTextModel As Identification.SemanticClassification
        Dim hrZShapeProfileDef As Identification.SemanticClassification
        Dim hrPropertyEnumeratedValue As Identification.SemanticClassification
        Dim hrPropertyBoundedValue As Identification.SemanticClassification
        Dim hrPropertyTableValue As Identification.SemanticClassification
        ' hrProjectedOrTrueLengthEnum and hrProjectedOrTrueLength are different nodes in different
        ' branches. The first sits under hrPresentationStyleAssignment and gets no table entries.
        ' The second sits under hrSimpleBooleanResult and gets five.
        Dim hrProjectedOrTrueLengthEnum As Identification.SemanticClassification
        Dim hrPresentationAppearanceAssignment As Identification.SemanticClassification
        Dim hrPresentationStyleSelect As Identification.SemanticClassification
        Dim hrLightIntensityDistribution As Identification.SemanticClassification
        Dim hrResourcePropertyAssignment As Identification.SemanticClassification
        Dim hrContextDependentMeasure As Identification.SemanticClassification
        Dim hrPresentationStyleByContext As Identification.SemanticClassification
        Dim hrMeasureWithUnitSet As Identification.SemanticClassification
        Dim hrResourceResourceRelationship As Identification.SemanticClassification
        Dim hrPropertyListValue As Identification.SemanticClassification
        Dim hrStructuralConnectionCondition As Identification.SemanticClassification
        Dim hrSimpleBooleanResult As Identification.SemanticClassification
        Dim hrProjectedOrTrueLength As Identification.SemanticClassification
        Dim hrCladdingTypes As Identification.SemanticClassification
        Dim hrBoundaryRepresentationModelShape As Identification.SemanticClassification
        Dim hrPropertyConstraintRelationship As Identification.SemanticClassification
        Dim hrOrganizationRelationship As Identification.SemanticClassification
        ' hrStairFlightTypes is a child of hrCladdingTypes. hrStairFlightType_Default hangs from
        ' hrMemberType_Stud instead, and hrStairFlightType_WinderStairFlight hangs from
        ' hrPropertyListValue.
        Dim hrStairFlightTypes As Identification.SemanticClassification
        Dim hrRampType_Ramp_Curved As Identification.SemanticClassification
        Dim hrRampFlightType_Ramp_Curved As Identification.SemanticClassification
        Dim hrBoundaryRepresentationTypes As Identification.SemanticClassification
        Dim hrRoofType_Hippedgableroof As Identification.SemanticClassification
        ' hrGroupTypes, a child of hrPropertyListValue, is unrelated in the tree to
        ' hrGroupType_Default, which sits under hrPlateType_Standard.
        Dim hrGroupTypes As Identification.SemanticClassification
        Dim hrRampType_TwoStraightRun As Identification.SemanticClassification
        Dim hrRampFlightType_TwoStraightRunRampFlight As Identification.SemanticClassification
        Dim hrStairFlightType_WinderStairFlight As Identification.SemanticClassification
        Dim hrRampFlightType_ComplexTransition As Identification.SemanticClassification
        Dim hrRepresentationMap As Identification.SemanticClassification
        Dim hrServiceLifeFactorTypeEnum As Identification.SemanticClassification
        Dim hrServiceLifeFactorType As Identification.SemanticClassification
        Dim hrRatioMeasure As Identification.SemanticClassification
        Dim hrProjectType_Hold As Identification.SemanticClassification
        Dim hrProjectType_Release As Identification.SemanticClassification
        Dim hrProjectType_Complete As Identification.SemanticClassification
        Dim hrPhysicalOrVirtualEnum As Identification.SemanticClassification
        Dim hrPhysicalOrVirtualTypes As Identification.SemanticClassification
        Dim hrPhysicalOrVirtual_Default As Identification.SemanticClassification
        Dim hrRationalBSplineSurfaceWithKnots As Identification.SemanticClassification
        Dim hrZoneType_NotDefined As Identification.SemanticClassification
        Dim hrOwnerType_Destruction As Identification.SemanticClassification
        Dim hrPredefinedDimensionSymbol As Identification.SemanticClassification
        Dim hrPredefinedTextFont As Identification.SemanticClassification
        Dim hrConstraintRelationship As Identification.SemanticClassification
        Dim hrDistributionControlElementResourceRelationship As Identification.SemanticClassification
        Dim hrColumnType_NotDefined As Identification.SemanticClassification
        Dim hrProcessTypes As Identification.SemanticClassification
        Dim hrProcess_Default As Identification.SemanticClassification
        Dim hrOutletType_Nozzle As Identification.SemanticClassification
        Dim hrOutletType_Sprinkler As Identification.SemanticClassification
        Dim hrColumnType_UserDefined As Identification.SemanticClassification
        Dim hrDistributionElementGroupRelationship As Identification.SemanticClassification
        Dim hrFillAreaStyle As Identification.SemanticClassification
        Dim hrTextStyleWithBoxCharacteristics As Identification.SemanticClassification
        Dim hrElectricFlowStorageDeviceType_NotDefined As Identification.SemanticClassification
        Dim hrActuatorType_NotDefined As Identification.SemanticClassification
        Dim hrSensorType_NotDefined As Identification.SemanticClassification
        Dim hrWindowType_NotDefined As Identification.SemanticClassification
        Dim hrCurveFont As Identification.SemanticClassification
        Dim hrCurtainWallType_NotDefined As Identification.SemanticClassification
        ' hrBooleanResult is a root child and unrelated to hrSimpleBooleanResult, which sits deep
        ' under hrPropertyListValue.
        Dim hrBooleanResult As Identification.SemanticClassification
        Dim hrRepresentationItem As Identification.SemanticClassification
        Dim hrObjectTypes As Identification.SemanticClassification
        ' hrObjectTypes and hrObject_Default are root siblings. Neither is the parent of the
        ' other.
        Dim hrObject_Default As Identification.SemanticClassification
        Dim hrLampTypes As Identification.SemanticClassification
        Dim hrLampType_Default As Identification.SemanticClassification
        ' hrLabor_Productivity is a root child with no link in the tree to hrLaborResourceTypes or
        ' its _Default.
        Dim hrLabor_Productivity As Identification.SemanticClassification
        Dim hrRailingType_NotDefined As Identification.SemanticClassification

        ' This must stay the first executable statement. The first fourteen creation calls, and
        ' many later ones, pass system as the last argument, and system is Nothing until this line
        ' has run. The root is the only node built with Classifications.Add directly. It is keyed
        ' by GetInheritanceHierarchyRootKey and its source comes from
        ' Identities.GetIAIIdenitificationSource for this same model. Every other node is built
        ' with GetInheritanceHierarchyClassification and hangs below it.
        system = model.Cube.Classifications.Add(GetInheritanceHierarchyRootKey, Resources2.StringLookup.GetString(164), Resources2.StringLookup.GetString(218), Identities.GetIAIIdenitificationSource(model), True)

        ' Each call returns the new classification, and that return value has two uses. It can be
        ' the last argument of a later call, which places the later node beneath it, and it can be
        ' the target of AddClassificationToTable entries further down. In this first group every
        ' node except hrMoldTypes goes directly under the root.
        hrPropertyTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(342), Resources2.StringLookup.GetString(370), system)
        ' Each creation call takes the model, two strings looked up by index and a parent
        ' classification. With system as parent, this node sits one level down, like
        ' hrPropertyTypes above.
        hrPremissionTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(406), Resources2.StringLookup.GetString(430), system)
        ' hrProductTypes and hrProductType_Default on the next line both receive system, so they
        ' are siblings rather than parent and child.
        hrProductTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(466), Resources2.StringLookup.GetString(498), system)
        ' Inside this paired run, a _Default node normally takes the root rather than its Types
        ' node as parent, so a pair stays flat at depth one.
        hrProductType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(538), Resources2.StringLookup.GetString(572), system)
        ' hrSpatialZoneTypes is not the parent of hrSpatialZoneType_Default on the next line. Both
        ' are depth one.
        hrSpatialZoneTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(606), Resources2.StringLookup.GetString(664), system)
        hrSpatialZoneType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(698), Resources2.StringLookup.GetString(724), system)
        ' The construction-equipment pair follows the same flat pattern, and each node later takes
        ' one table string.
        hrConstructionEquipmentResourceTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(766), Resources2.StringLookup.GetString(826), system)
        hrConstructionEquipmentResourceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(868), Resources2.StringLookup.GetString(934), system)
        ' hrConstructionProductResourceTypes later takes one table string and never appears as a
        ' parent.
        hrConstructionProductResourceTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(976), Resources2.StringLookup.GetString(1026), system)
        ' This becomes the first non-root parent in the method. That gives hrMoldTypes a depth of
        ' two: root, this node, hrMoldTypes.
        hrConstructionProductResourceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1068), Resources2.StringLookup.GetString(1112), system)
        ' This is the first node whose parent is not the root. It goes under
        ' hrConstructionProductResourceType_Default, which is assigned on the line above. Moving
        ' this line above that one would pass Nothing as the parent.
        hrMoldTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1166), Resources2.StringLookup.GetString(1218), hrConstructionProductResourceType_Default)
        ' hrMoldType_Default goes under the root, not under hrMoldTypes. Entries filed under one
        ' of these two classifications do not reach the other through the tree.
        hrMoldType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1272), Resources2.StringLookup.GetString(1306), system)
        ' hrTaskTypes and hrTaskType_Default are root siblings, and each later takes one table
        ' string.
        hrTaskTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1348), Resources2.StringLookup.GetString(1386), system)
        hrTaskType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1446), Resources2.StringLookup.GetString(1492), system)

        ' hrWallTypes is separate from hrWallSubtypes, built later. Only hrWallSubtypes receives
        ' children, so new wall variants belong under that node, not this one.
        hrWallTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1552), Resources2.StringLookup.GetString(1622), system)
        hrWallType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1682), Resources2.StringLookup.GetString(1736), system)
        ' hrCurtainWallTypes is never passed as a parent. The curtain-wall variants built later
        ' take system instead, which keeps them at depth one.
        hrCurtainWallTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1796), Resources2.StringLookup.GetString(1860), system)
        hrCurtainWallType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(1920), Resources2.StringLookup.GetString(1968), system)
        ' hrDoorTypes later takes four table strings, placed around the single string for its
        ' child hrDoorType_Default.
        hrDoorTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2018), Resources2.StringLookup.GetString(2064), system)
        ' Parented on hrDoorTypes from the line above, so this node sits one level deeper than the
        ' other _Default nodes in this block. The assignment of hrDoorTypes must stay above it.
        hrDoorType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2128), Resources2.StringLookup.GetString(2184), hrDoorTypes)
        ' hrWindowTypes is never named as a parent. The window variants are built under
        ' hrDoorType_Opening, and hrWindowType_NotDefined under the root.
        hrWindowTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2248), Resources2.StringLookup.GetString(2278), system)
        ' hrWindowType_Default is a root sibling of hrWindowTypes, not its child.
        hrWindowType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2324), Resources2.StringLookup.GetString(2400), system)
        ' The beam, column and member Types/_Default pairs from here on are all root children.
        ' Each takes one table string, and none is passed as a parent.
        hrBeamTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2446), Resources2.StringLookup.GetString(2528), system)
        hrBeamType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2574), Resources2.StringLookup.GetString(2628), system)
        hrColumnTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2674), Resources2.StringLookup.GetString(2744), system)
        hrColumnType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2786), Resources2.StringLookup.GetString(2836), system)
        hrMemberTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2870), Resources2.StringLookup.GetString(2908), system)
        hrMemberType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(2978), Resources2.StringLookup.GetString(3036), system)

        ' The plate, slab, roof, covering, stair, railing and ramp pairs below continue the flat
        ' pattern. Every one is passed system, and none is ever passed as a parent.
        hrPlateTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3106), Resources2.StringLookup.GetString(3158), system)
        hrPlateType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3228), Resources2.StringLookup.GetString(3260), system)
        hrSlabTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3302), Resources2.StringLookup.GetString(3334), system)
        hrSlabType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3374), Resources2.StringLookup.GetString(3420), system)
        hrRoofTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3460), Resources2.StringLookup.GetString(3510), system)
        hrRoofType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3550), Resources2.StringLookup.GetString(3608), system)
        hrCoveringTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3668), Resources2.StringLookup.GetString(3716), system)
        hrCoveringType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3776), Resources2.StringLookup.GetString(3848), system)
        hrStairTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(3908), Resources2.StringLookup.GetString(3976), system)
        hrStairType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4050), Resources2.StringLookup.GetString(4094), system)
        hrRailingTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4154), Resources2.StringLookup.GetString(4180), system)
        hrRailingType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4244), Resources2.StringLookup.GetString(4302), system)
        hrRampTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4348), Resources2.StringLookup.GetString(4394), system)
        hrRampType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4454), Resources2.StringLookup.GetString(4506), system)

        ' These continue the Types/_Default pattern, mostly under the root. Two exceptions in this
        ' block depend on an earlier line: hrWorkType_Default depends on hrWorkTypes, and
        ' hrOpeningElementType_Shaft depends on hrOpeningElementType_Opening.
        hrRampFlightTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4580), Resources2.StringLookup.GetString(4642), system)
        ' hrRampFlightType_Default is a root sibling of hrRampFlightTypes. Neither takes children.
        hrRampFlightType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4716), Resources2.StringLookup.GetString(4744), system)
        ' The project-order, subcontract and labor-resource pairs from here through
        ' hrLaborResourceType_Default each take exactly one table string per node.
        hrProjectOrderTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4786), Resources2.StringLookup.GetString(4812), system)
        hrProjectOrderType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4854), Resources2.StringLookup.GetString(4932), system)
        hrSubContractResourceTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(4974), Resources2.StringLookup.GetString(5010), system)
        hrSubContractResourceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5052), Resources2.StringLookup.GetString(5094), system)
        hrLaborResourceTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5136), Resources2.StringLookup.GetString(5188), system)
        hrLaborResourceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5230), Resources2.StringLookup.GetString(5264), system)
        ' hrWorkTypes is depth one, so hrWorkType_Default, built under it on the next line, is
        ' depth two.
        hrWorkTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5306), Resources2.StringLookup.GetString(5352), system)
        ' Placed under hrWorkTypes, so the assignment one line up must come first. hrWorkTypes
        ' receives nine table entries below, and this node receives two.
        hrWorkType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5410), Resources2.StringLookup.GetString(5476), hrWorkTypes)
        ' hrWorkTaskTypes is unrelated to hrWorkTypes in the tree. Both hang from the root, and
        ' the work-task pair takes one table string per node.
        hrWorkTaskTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5534), Resources2.StringLookup.GetString(5574), system)
        hrWorkTaskType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5614), Resources2.StringLookup.GetString(5648), system)
        ' hrZoneTypes and hrZoneType_Default are root siblings that take three and two table
        ' strings.
        hrZoneTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5688), Resources2.StringLookup.GetString(5716), system)
        hrZoneType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5756), Resources2.StringLookup.GetString(5796), system)
        ' hrSpaceTypes opens the space trio. It and its two siblings each take one table string.
        hrSpaceTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5860), Resources2.StringLookup.GetString(5894), system)
        hrSpaceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(5930), Resources2.StringLookup.GetString(5988), system)
        ' The space branch has a third member next to Types and _Default, and all three hang
        ' directly from the root.
        hrSpaceType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6024), Resources2.StringLookup.GetString(6058), system)
        ' hrOpeningElementTypes, hrOpeningElementType_Default and hrOpeningElementType_Opening all
        ' take system as parent, and each later receives one table string.
        hrOpeningElementTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6098), Resources2.StringLookup.GetString(6120), system)
        hrOpeningElementType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6156), Resources2.StringLookup.GetString(6208), system)
        hrOpeningElementType_Opening = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6244), Resources2.StringLookup.GetString(6286), system)
        ' Placed under hrOpeningElementType_Opening from the previous line, not under the root.
        ' All six shaft entries in the table land on this node, two levels below the root.
        hrOpeningElementType_Shaft = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6328), Resources2.StringLookup.GetString(6382), hrOpeningElementType_Opening)


        ' hrWallSubtypes serves only as a parent. No AddClassificationToTable call names it, so
        ' anything filed in the table lands on one of its four children. Removing it would leave
        ' the next four calls with a Nothing parent.
        hrWallSubtypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6424), Resources2.StringLookup.GetString(6462), system)
        ' All four wall children depend on hrWallSubtypes, assigned one line up, and sit two
        ' levels below the root.
        hrWallType_Elementedwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6512), Resources2.StringLookup.GetString(6554), hrWallSubtypes)
        ' hrWallType_Solidwall, like its three siblings, is depth two: root, hrWallSubtypes, this
        ' node.
        hrWallType_Solidwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6604), Resources2.StringLookup.GetString(6652), hrWallSubtypes)
        ' hrWallType_Plumbingwall takes three table strings, the most of the four wall children.
        ' Elementedwall and Solidwall take one each, and Elevatorshaftwall takes two.
        hrWallType_Plumbingwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6722), Resources2.StringLookup.GetString(6764), hrWallSubtypes)
        ' hrCurtainWallType_Elevatorshaftwall, built a few lines down, is a separate root child
        ' and not a sibling of this node.
        hrWallType_Elevatorshaftwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6834), Resources2.StringLookup.GetString(6880), hrWallSubtypes)

        ' The four curtain-wall nodes go straight under the root, unlike the wall nodes above.
        ' Together they receive eleven table entries.
        hrCurtainWallType_Solidwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(6930), Resources2.StringLookup.GetString(6994), system)
        hrCurtainWallType_Polygonalwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7068), Resources2.StringLookup.GetString(7112), system)
        hrCurtainWallType_Shearwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7182), Resources2.StringLookup.GetString(7246), system)
        hrCurtainWallType_Elevatorshaftwall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7316), Resources2.StringLookup.GetString(7368), system)

        ' Door and window nodes form a small subtree: hrDoorType_Door under the root, three
        ' children under it, and three more under hrDoorType_Opening. These must be created in
        ' this order because each parent is assigned before its children.
        hrDoorType_Door = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7422), Resources2.StringLookup.GetString(7452), system)
        ' hrDoorType_Gate, hrDoorType_Trapdoor and hrDoorType_Opening all take hrDoorType_Door
        ' from the line above as their parent.
        hrDoorType_Gate = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7492), Resources2.StringLookup.GetString(7552), hrDoorType_Door)
        ' hrDoorType_Trapdoor, like hrDoorType_Gate, sits at depth two with one table string and
        ' no children.
        hrDoorType_Trapdoor = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7592), Resources2.StringLookup.GetString(7648), hrDoorType_Door)
        ' hrDoorType_Opening is depth two and must be assigned before the three lines after it,
        ' which pass it as parent.
        hrDoorType_Opening = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7688), Resources2.StringLookup.GetString(7744), hrDoorType_Door)
        ' hrWindowType_Window is depth three: root, hrDoorType_Door, hrDoorType_Opening, this
        ' node. It takes one table string.
        hrWindowType_Window = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7784), Resources2.StringLookup.GetString(7826), hrDoorType_Opening)
        ' hrWindowType_Skylight shares that parent and depth, and takes one table string.
        hrWindowType_Skylight = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7866), Resources2.StringLookup.GetString(7908), hrDoorType_Opening)
        ' hrOpeningType_Door is the third child of hrDoorType_Opening and later receives two table
        ' strings.
        hrOpeningType_Door = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(7948), Resources2.StringLookup.GetString(7996), hrDoorType_Opening)

        ' hrBeamType_Joist is the top of a three-step chain: root, hrBeamType_Joist,
        ' hrBeamType_Lintel, hrMemberType_Brace. Each line depends on the one before it.
        hrBeamType_Joist = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8036), Resources2.StringLookup.GetString(8080), system)
        ' hrBeamType_Lintel is depth two, and its child hrMemberType_Brace is depth three. Each
        ' takes one table string.
        hrBeamType_Lintel = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8136), Resources2.StringLookup.GetString(8194), hrBeamType_Joist)

        hrMemberType_Brace = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8250), Resources2.StringLookup.GetString(8314), hrBeamType_Lintel)
        ' hrMemberType_Beam returns to the root as parent and is passed on as the parent of
        ' hrColumnType_Column.
        hrMemberType_Beam = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8370), Resources2.StringLookup.GetString(8396), system)

        ' hrColumnType_Column is depth two under hrMemberType_Beam, and hrColumnTypes plays no
        ' part.
        hrColumnType_Column = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8438), Resources2.StringLookup.GetString(8476), hrMemberType_Beam)
        ' These seven member nodes hang directly from the root. hrMemberType_Purlin, the last of
        ' them, becomes the parent of the next two.
        hrMemberType_Chord = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8518), Resources2.StringLookup.GetString(8588), system)
        ' Collar, Member, Mullion, Plate and Post, along with Chord above, each take one table
        ' string and have no children.
        hrMemberType_Collar = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8634), Resources2.StringLookup.GetString(8704), system)
        hrMemberType_Member = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8746), Resources2.StringLookup.GetString(8794), system)
        hrMemberType_Mullion = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8836), Resources2.StringLookup.GetString(8892), system)
        hrMemberType_Plate = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(8926), Resources2.StringLookup.GetString(8988), system)
        hrMemberType_Post = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9044), Resources2.StringLookup.GetString(9074), system)
        ' hrMemberType_Purlin takes one table string, while its children take two
        ' (hrMemberType_Truss) and one (hrMemberType_Rafter).
        hrMemberType_Purlin = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9132), Resources2.StringLookup.GetString(9170), system)

        hrMemberType_Truss = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9224), Resources2.StringLookup.GetString(9254), hrMemberType_Purlin)
        hrMemberType_Rafter = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9308), Resources2.StringLookup.GetString(9338), hrMemberType_Purlin)
        ' hrMemberType_Stringer goes under the root, and hrMemberType_Strut on the next line hangs
        ' from it.
        hrMemberType_Stringer = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9392), Resources2.StringLookup.GetString(9444), system)
        ' hrMemberType_Strut is depth two and takes one table string. Its parent
        ' hrMemberType_Stringer takes two.
        hrMemberType_Strut = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9498), Resources2.StringLookup.GetString(9568), hrMemberType_Stringer)
        ' hrMemberType_Stiffener is depth one. hrMemberType_Stud, hrSlabType_Standard and
        ' hrSlabType_Pavement all name it as parent, so it must be assigned before all three.
        hrMemberType_Stiffener = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9622), Resources2.StringLookup.GetString(9668), system)
        ' hrMemberType_Stud, at depth two, is named as parent by fifteen later creation calls.
        ' Moving this line down would leave many of them with a Nothing parent.
        hrMemberType_Stud = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9710), Resources2.StringLookup.GetString(9774), hrMemberType_Stiffener)
        ' hrPlateType_Sheet is depth three with one table string and no children.
        hrPlateType_Sheet = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9816), Resources2.StringLookup.GetString(9852), hrMemberType_Stud)
        ' hrPlateType_Cladding_Panel must precede the next two lines, which name it as parent. It
        ' takes two table strings.
        hrPlateType_Cladding_Panel = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(9906), Resources2.StringLookup.GetString(9978), hrMemberType_Stud)
        ' hrPlateType_Curtain_Panel is depth four: root, hrMemberType_Stiffener,
        ' hrMemberType_Stud, hrPlateType_Cladding_Panel, this node.
        hrPlateType_Curtain_Panel = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10020), Resources2.StringLookup.GetString(10096), hrPlateType_Cladding_Panel)
        ' hrPlateType_Shear_Panel is a depth-four sibling of hrPlateType_Curtain_Panel and takes
        ' one table string.
        hrPlateType_Shear_Panel = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10138), Resources2.StringLookup.GetString(10214), hrPlateType_Cladding_Panel)
        ' hrMemberType_Column is depth three under hrMemberType_Stud. It is not the
        ' hrColumnType_Column node built under hrMemberType_Beam.
        hrMemberType_Column = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10256), Resources2.StringLookup.GetString(10294), hrMemberType_Stud)
        ' hrPlateType_Web is the parent of the roof chain that follows. The chain is root,
        ' hrMemberType_Stiffener, hrMemberType_Stud, hrPlateType_Web, hrRoofType_Shedroof,
        ' hrRoofType_Hiproof, hrRoofType_Gableroof. That puts hrRoofType_Gableroof six levels
        ' down, and each of these lines must stay after its parent's line.
        hrPlateType_Web = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10348), Resources2.StringLookup.GetString(10368), hrMemberType_Stud)
        ' hrRoofType_Shedroof is depth four. It has two children, hrRoofType_Hiproof and
        ' hrRoofType_Butterflyroof, and takes three table strings.
        hrRoofType_Shedroof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10410), Resources2.StringLookup.GetString(10444), hrPlateType_Web)
        ' hrRoofType_Hiproof is depth five and takes one table string. Its only child is
        ' hrRoofType_Gableroof.
        hrRoofType_Hiproof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10486), Resources2.StringLookup.GetString(10520), hrRoofType_Shedroof)
        ' Depends on hrRoofType_Hiproof from the line above, not on hrRoofType_Shedroof.
        hrRoofType_Gableroof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10562), Resources2.StringLookup.GetString(10594), hrRoofType_Hiproof)
        ' hrRoofType_Butterflyroof goes back to hrRoofType_Shedroof as parent, which makes it a
        ' depth-five sibling of hrRoofType_Hiproof.
        hrRoofType_Butterflyroof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10636), Resources2.StringLookup.GetString(10674), hrRoofType_Shedroof)
        ' hrRoofType_Flatroof is a depth-four child of hrPlateType_Web alongside
        ' hrRoofType_Shedroof, and takes two table strings.
        hrRoofType_Flatroof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10716), Resources2.StringLookup.GetString(10736), hrPlateType_Web)
        ' hrRoofType_Mansardroof skips hrPlateType_Web and hangs from hrMemberType_Stud at depth
        ' three. It takes two table strings and must precede hrMemberType_Shear_Panel.
        hrRoofType_Mansardroof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10778), Resources2.StringLookup.GetString(10822), hrMemberType_Stud)


        ' Four levels below the root: hrMemberType_Stiffener, hrMemberType_Stud,
        ' hrRoofType_Mansardroof, then this node. It receives four table entries.
        hrMemberType_Shear_Panel = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(10896), Resources2.StringLookup.GetString(10964), hrRoofType_Mansardroof)


        ' hrPlateType_Curtain_Wall is a depth-three child of hrMemberType_Stud with one table
        ' string.
        hrPlateType_Curtain_Wall = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11038), Resources2.StringLookup.GetString(11072), hrMemberType_Stud)
        ' hrRampFlightType_Ramp_Double_Straight is depth three and has no children.
        hrRampFlightType_Ramp_Double_Straight = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11126), Resources2.StringLookup.GetString(11164), hrMemberType_Stud)
        ' hrRampFlightType_Ramp_Single_Straight must precede hrSlabType_Floor_slab on the next
        ' line, which names it as parent.
        hrRampFlightType_Ramp_Single_Straight = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11218), Resources2.StringLookup.GetString(11250), hrMemberType_Stud)
        ' hrSlabType_Floor_slab is depth four: root, hrMemberType_Stiffener, hrMemberType_Stud,
        ' hrRampFlightType_Ramp_Single_Straight, this node. One table string targets it.
        hrSlabType_Floor_slab = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11324), Resources2.StringLookup.GetString(11376), hrRampFlightType_Ramp_Single_Straight)


        ' hrCoveringType_Roofing and hrCoveringType_Wrapping are the only covering nodes under
        ' hrMemberType_Stud. They take one and three table strings.
        hrCoveringType_Roofing = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11450), Resources2.StringLookup.GetString(11508), hrMemberType_Stud)
        hrCoveringType_Wrapping = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11578), Resources2.StringLookup.GetString(11606), hrMemberType_Stud)
        ' hrStairType_SpiralStair takes one table string, and hrStairType_FreeformStair on the
        ' next line takes three. Both are depth three.
        hrStairType_SpiralStair = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11648), Resources2.StringLookup.GetString(11682), hrMemberType_Stud)
        hrStairType_FreeformStair = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11732), Resources2.StringLookup.GetString(11752), hrMemberType_Stud)
        ' hrRampFlightType_Ramp_Spiral is depth three, takes two table strings, and is the parent
        ' for the next two creation lines.
        hrRampFlightType_Ramp_Spiral = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11794), Resources2.StringLookup.GetString(11824), hrMemberType_Stud)
        ' hrRampFlightType_Ramp_Freeform and hrStairFlightType_SpiralStairFlight both need
        ' hrRampFlightType_Ramp_Spiral, which is assigned on the line above.
        hrRampFlightType_Ramp_Freeform = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11878), Resources2.StringLookup.GetString(11922), hrRampFlightType_Ramp_Spiral)
        ' hrStairFlightType_SpiralStairFlight is depth four, a sibling of
        ' hrRampFlightType_Ramp_Freeform.
        hrStairFlightType_SpiralStairFlight = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(11976), Resources2.StringLookup.GetString(12014), hrRampFlightType_Ramp_Spiral)
        ' hrPremissionType_AccessPermit is depth three. Its assignment must precede the next three
        ' lines, which all name it as parent.
        hrPremissionType_AccessPermit = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12068), Resources2.StringLookup.GetString(12092), hrMemberType_Stud)
        ' hrRailingType_Guardrail is depth four with two table strings.
        hrRailingType_Guardrail = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12134), Resources2.StringLookup.GetString(12172), hrPremissionType_AccessPermit)
        ' hrPremissionType_AccessRequest is depth four with one table string.
        hrPremissionType_AccessRequest = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12214), Resources2.StringLookup.GetString(12258), hrPremissionType_AccessPermit)
        ' hrPremissionType_Default is depth four with two table strings. It has no tie to
        ' hrPremissionTypes at depth one.
        hrPremissionType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12300), Resources2.StringLookup.GetString(12334), hrPremissionType_AccessPermit)
        ' hrStairFlightType_Default is the last creation call to name hrMemberType_Stud as parent.
        ' It is depth three with one table string.
        hrStairFlightType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12376), Resources2.StringLookup.GetString(12408), hrMemberType_Stud)
        ' hrSlabType_Standard goes back up to hrMemberType_Stiffener and opens a separate branch
        ' at depth two. It receives no table strings.
        hrSlabType_Standard = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12478), Resources2.StringLookup.GetString(12508), hrMemberType_Stiffener)
        ' hrPlateType_Standard is depth three and the parent of the next two nodes. It takes five
        ' table strings.
        hrPlateType_Standard = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12578), Resources2.StringLookup.GetString(12628), hrSlabType_Standard)
        ' hrGroupType_Default is depth four with two table strings.
        hrGroupType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12698), Resources2.StringLookup.GetString(12758), hrPlateType_Standard)
        ' hrZoneType_Standard is depth four and must precede hrMemberType_Pile, which names it as
        ' parent.
        hrZoneType_Standard = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12828), Resources2.StringLookup.GetString(12890), hrPlateType_Standard)
        ' hrMemberType_Pile is the deepest node of this branch at depth five: root,
        ' hrMemberType_Stiffener, hrSlabType_Standard, hrPlateType_Standard, hrZoneType_Standard,
        ' this node.
        hrMemberType_Pile = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(12960), Resources2.StringLookup.GetString(13002), hrZoneType_Standard)
        ' hrSlabType_Pavement is depth two under hrMemberType_Stiffener. It takes seven table
        ' strings and is the parent of the next six covering nodes.
        hrSlabType_Pavement = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13076), Resources2.StringLookup.GetString(13144), hrMemberType_Stiffener)
        ' hrCoveringType_Standard and the five covering nodes after it are depth-three siblings.
        ' Standard takes two table strings.
        hrCoveringType_Standard = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13186), Resources2.StringLookup.GetString(13228), hrSlabType_Pavement)
        hrCoveringType_Ceiling = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13270), Resources2.StringLookup.GetString(13288), hrSlabType_Pavement)
        hrCoveringType_Flooring = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13330), Resources2.StringLookup.GetString(13348), hrSlabType_Pavement)
        hrCoveringType_Cladding = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13390), Resources2.StringLookup.GetString(13418), hrSlabType_Pavement)
        ' hrCoveringType_Insulation takes three table strings, as does hrCoveringType_Ceiling,
        ' while Flooring, Cladding and Membrane take one each.
        hrCoveringType_Insulation = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13460), Resources2.StringLookup.GetString(13478), hrSlabType_Pavement)
        hrCoveringType_Membrane = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13520), Resources2.StringLookup.GetString(13542), hrSlabType_Pavement)
        ' Here the parent returns to the root. hrCoveringType_Sleeving does not sit with the other
        ' covering nodes under hrSlabType_Pavement.
        hrCoveringType_Sleeving = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13584), Resources2.StringLookup.GetString(13628), system)
        ' hrWorkType_NotDefined is depth one and receives no table strings. hrSiteType_Default,
        ' hrRepresentationMap and hrRatioMeasure all name it as parent, so it must be assigned
        ' before any of them.
        hrWorkType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13670), Resources2.StringLookup.GetString(13688), system)
        ' hrSiteType_Default is depth two, and every node built eight levels down lies beneath it.
        hrSiteType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13710), Resources2.StringLookup.GetString(13752), hrWorkType_NotDefined)
        ' hrConstructionResourceType_Default is depth three and is passed as parent to six later
        ' creation calls. It also takes three table strings.
        hrConstructionResourceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13774), Resources2.StringLookup.GetString(13796), hrSiteType_Default)
        ' hrPlacingType_Default is depth four with one table string and no children.
        hrPlacingType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13818), Resources2.StringLookup.GetString(13838), hrConstructionResourceType_Default)
        ' hrCompoundPlaneAngleMeasure is depth four, which puts its child hrProjectType_Issue at
        ' depth five.
        hrCompoundPlaneAngleMeasure = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13860), Resources2.StringLookup.GetString(13884), hrConstructionResourceType_Default)
        ' Depends on hrCompoundPlaneAngleMeasure from the line above. That node receives fourteen
        ' table entries, and this one receives two.
        hrProjectType_Issue = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13906), Resources2.StringLookup.GetString(13938), hrCompoundPlaneAngleMeasure)
        ' hrProjectOrderType_Variation is depth four with seven table strings. It parents
        ' hrProjectType_Variation on the next line.
        hrProjectOrderType_Variation = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(13980), Resources2.StringLookup.GetString(14000), hrConstructionResourceType_Default)
        ' hrProjectType_Variation is depth five with two table strings.
        hrProjectType_Variation = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14022), Resources2.StringLookup.GetString(14044), hrProjectOrderType_Variation)
        ' hrProjectType_Default is depth four and must precede hrResourceType_Default, which names
        ' it as parent.
        hrProjectType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14086), Resources2.StringLookup.GetString(14110), hrConstructionResourceType_Default)
        ' hrResourceType_Default is depth five with two table strings.
        hrResourceType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14132), Resources2.StringLookup.GetString(14150), hrProjectType_Default)
        ' hrPresentationStyleAssignment is depth four, is named as parent by five later calls, and
        ' takes three table strings.
        hrPresentationStyleAssignment = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14192), Resources2.StringLookup.GetString(14216), hrConstructionResourceType_Default)
        ' hrSurfaceReinforcementAreaSystem is depth five. Four later calls name it as parent, so
        ' it must stay above all of them. It takes seven table strings.
        hrSurfaceReinforcementAreaSystem = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14238), Resources2.StringLookup.GetString(14262), hrPresentationStyleAssignment)
        ' hrTextLiteral is depth six and the parent of hrMeasureWithUnit and hrBooleanExpression.
        hrTextLiteral = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14304), Resources2.StringLookup.GetString(14344), hrSurfaceReinforcementAreaSystem)
        ' hrMeasureWithUnit is depth seven with one table string. Its only child is
        ' hrRailingType_Handrail.
        hrMeasureWithUnit = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14386), Resources2.StringLookup.GetString(14444), hrTextLiteral)
        ' hrRailingType_Handrail is depth eight: root, hrWorkType_NotDefined, hrSiteType_Default,
        ' hrConstructionResourceType_Default, hrPresentationStyleAssignment,
        ' hrSurfaceReinforcementAreaSystem, hrTextLiteral, hrMeasureWithUnit, this node. It takes
        ' four table strings.
        hrRailingType_Handrail = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14502), Resources2.StringLookup.GetString(14548), hrMeasureWithUnit)
        ' hrBooleanExpression is a depth-seven sibling of hrMeasureWithUnit with one table string.
        hrBooleanExpression = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14606), Resources2.StringLookup.GetString(14624), hrTextLiteral)
        ' hrTrimmedCurve, hrPropertySet and hrPriorRelationship form a chain, each depending on
        ' the line above. hrPriorRelationship ends up eight levels down.
        hrTrimmedCurve = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14670), Resources2.StringLookup.GetString(14718), hrSurfaceReinforcementAreaSystem)
        ' hrPropertySet is depth seven and takes nine table strings.
        hrPropertySet = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14760), Resources2.StringLookup.GetString(14816), hrTrimmedCurve)
        ' hrPriorRelationship has one table string and no children.
        hrPriorRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14876), Resources2.StringLookup.GetString(14914), hrPropertySet)
        ' hrProcessRelationship on the next line depends on this node. Both nodes also receive
        ' table entries of their own.
        hrManifoldSolidBrepShapeRepresentation = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(14974), Resources2.StringLookup.GetString(15016), hrSurfaceReinforcementAreaSystem)
        ' hrProcessRelationship is depth seven under hrManifoldSolidBrepShapeRepresentation and
        ' takes one table string.
        hrProcessRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15072), Resources2.StringLookup.GetString(15098), hrManifoldSolidBrepShapeRepresentation)
        ' hrProperty_Set_Template is depth six. Its two children are built on the next two lines.
        hrProperty_Set_Template = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15154), Resources2.StringLookup.GetString(15192), hrSurfaceReinforcementAreaSystem)
        ' hrProperty_EnumeratedValue is depth seven with one table string.
        hrProperty_EnumeratedValue = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15234), Resources2.StringLookup.GetString(15288), hrProperty_Set_Template)
        ' hrElectricalDemandRelationship is depth seven and must precede hrMaterialConstituent,
        ' which names it as parent.
        hrElectricalDemandRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15330), Resources2.StringLookup.GetString(15390), hrProperty_Set_Template)
        ' hrMaterialConstituent is depth eight with two table strings.
        hrMaterialConstituent = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15432), Resources2.StringLookup.GetString(15464), hrElectricalDemandRelationship)
        ' hrRepresentationContext returns to hrPresentationStyleAssignment as parent. It is depth
        ' five with one table string.
        hrRepresentationContext = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15520), Resources2.StringLookup.GetString(15538), hrPresentationStyleAssignment)

        ' hrPriorRequirement is depth five with four table strings and no children.
        hrPriorRequirement = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15580), Resources2.StringLookup.GetString(15636), hrPresentationStyleAssignment)
        ' hrTextStyleTextModel is depth five and receives no table strings. hrZShapeProfileDef and
        ' hrPropertyTableValue both name it as parent.
        hrTextStyleTextModel = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15678), Resources2.StringLookup.GetString(15724), hrPresentationStyleAssignment)

        ' hrZShapeProfileDef is depth six and parents the next two nodes. It takes three table
        ' strings.
        hrZShapeProfileDef = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15782), Resources2.StringLookup.GetString(15824), hrTextStyleTextModel)
        ' hrPropertyEnumeratedValue is depth seven. The similarly named hrProperty_EnumeratedValue
        ' is a different node under hrProperty_Set_Template.
        hrPropertyEnumeratedValue = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15882), Resources2.StringLookup.GetString(15936), hrZShapeProfileDef)
        ' hrPropertyBoundedValue is a depth-seven sibling of hrPropertyEnumeratedValue with one
        ' table string.
        hrPropertyBoundedValue = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(15994), Resources2.StringLookup.GetString(16048), hrZShapeProfileDef)
        ' hrPropertyTableValue goes back to hrTextStyleTextModel as parent, at depth six, and
        ' takes one table string.
        hrPropertyTableValue = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16106), Resources2.StringLookup.GetString(16152), hrTextStyleTextModel)
        ' hrProjectedOrTrueLengthEnum is depth five. It takes no table strings and parents the
        ' next two nodes.
        hrProjectedOrTrueLengthEnum = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16210), Resources2.StringLookup.GetString(16248), hrPresentationStyleAssignment)

        ' hrPresentationAppearanceAssignment is depth six with three table strings.
        hrPresentationAppearanceAssignment = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16306), Resources2.StringLookup.GetString(16356), hrProjectedOrTrueLengthEnum)
        ' hrPresentationStyleSelect is depth six, takes two table strings, and parents the next
        ' two nodes.
        hrPresentationStyleSelect = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16414), Resources2.StringLookup.GetString(16456), hrProjectedOrTrueLengthEnum)
        ' hrLightIntensityDistribution and hrResourcePropertyAssignment on the next line are depth
        ' seven with one table string each.
        hrLightIntensityDistribution = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16514), Resources2.StringLookup.GetString(16566), hrPresentationStyleSelect)
        hrResourcePropertyAssignment = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16624), Resources2.StringLookup.GetString(16680), hrPresentationStyleSelect)
        ' hrContextDependentMeasure goes back up to hrConstructionResourceType_Default. It
        ' receives no table entries and is only the parent of hrPresentationStyleByContext, which
        ' receives six.
        hrContextDependentMeasure = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16738), Resources2.StringLookup.GetString(16764), hrConstructionResourceType_Default)
        ' hrPresentationStyleByContext is depth five: root, hrWorkType_NotDefined,
        ' hrSiteType_Default, hrConstructionResourceType_Default, hrContextDependentMeasure, this
        ' node.
        hrPresentationStyleByContext = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16786), Resources2.StringLookup.GetString(16836), hrContextDependentMeasure)
        ' A second chain under hrSiteType_Default: hrMeasureWithUnitSet, then
        ' hrResourceResourceRelationship, then hrPropertyListValue. Each step depends on the line
        ' before it.
        hrMeasureWithUnitSet = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16890), Resources2.StringLookup.GetString(16920), hrSiteType_Default)
        ' hrResourceResourceRelationship is depth four. It takes two table strings, placed far
        ' apart in the table.
        hrResourceResourceRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16942), Resources2.StringLookup.GetString(16974), hrMeasureWithUnitSet)
        ' hrPropertyListValue is depth five. Five later creation calls name it as parent.
        hrPropertyListValue = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(16996), Resources2.StringLookup.GetString(17028), hrResourceResourceRelationship)
        ' hrStructuralConnectionCondition is depth six with twelve table strings and no children.
        hrStructuralConnectionCondition = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17070), Resources2.StringLookup.GetString(17118), hrPropertyListValue)
        ' hrSimpleBooleanResult is depth six and receives no table strings. It must precede
        ' hrProjectedOrTrueLength and hrCladdingTypes.
        hrSimpleBooleanResult = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17160), Resources2.StringLookup.GetString(17216), hrPropertyListValue)
        ' hrProjectedOrTrueLength is depth seven with five table strings.
        hrProjectedOrTrueLength = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17258), Resources2.StringLookup.GetString(17328), hrSimpleBooleanResult)

        ' hrCladdingTypes is depth seven and takes one table string. It is the parent of the eight
        ' nodes that follow, all at depth eight.
        hrCladdingTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17388), Resources2.StringLookup.GetString(17452), hrSimpleBooleanResult)
        hrBoundaryRepresentationModelShape = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17512), Resources2.StringLookup.GetString(17574), hrCladdingTypes)
        hrPropertyConstraintRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17634), Resources2.StringLookup.GetString(17680), hrCladdingTypes)
        hrOrganizationRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17740), Resources2.StringLookup.GetString(17780), hrCladdingTypes)

        ' hrStairFlightTypes is a depth-eight child of hrCladdingTypes with three table strings.
        hrStairFlightTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17840), Resources2.StringLookup.GetString(17890), hrCladdingTypes)
        ' hrRampType_Ramp_Curved (four table strings) and hrRampFlightType_Ramp_Curved on the next
        ' line (two) are depth-eight siblings despite their similar names.
        hrRampType_Ramp_Curved = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(17950), Resources2.StringLookup.GetString(17990), hrCladdingTypes)
        hrRampFlightType_Ramp_Curved = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18050), Resources2.StringLookup.GetString(18102), hrCladdingTypes)
        ' hrBoundaryRepresentationTypes is another depth-eight child of hrCladdingTypes.
        hrBoundaryRepresentationTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18162), Resources2.StringLookup.GetString(18204), hrCladdingTypes)
        ' hrRoofType_Hippedgableroof is the only roof variant outside both the root level and the
        ' hrMemberType_Stud subtree. It takes two table strings.
        hrRoofType_Hippedgableroof = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18264), Resources2.StringLookup.GetString(18320), hrCladdingTypes)
        ' hrGroupTypes goes back to hrPropertyListValue as parent, at depth six, and parents the
        ' next two nodes.
        hrGroupTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18380), Resources2.StringLookup.GetString(18430), hrPropertyListValue)
        ' hrRampType_TwoStraightRun and hrRampFlightType_TwoStraightRunRampFlight are depth seven
        ' with one table string each.
        hrRampType_TwoStraightRun = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18486), Resources2.StringLookup.GetString(18538), hrGroupTypes)
        hrRampFlightType_TwoStraightRunRampFlight = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18594), Resources2.StringLookup.GetString(18628), hrGroupTypes)
        ' hrStairFlightType_WinderStairFlight (two table strings) and
        ' hrRampFlightType_ComplexTransition (one) are depth-six children of hrPropertyListValue.
        hrStairFlightType_WinderStairFlight = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18684), Resources2.StringLookup.GetString(18736), hrPropertyListValue)
        hrRampFlightType_ComplexTransition = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18778), Resources2.StringLookup.GetString(18842), hrPropertyListValue)
        ' hrRepresentationMap receives no table entries. It is the parent of
        ' hrServiceLifeFactorTypeEnum, and hrServiceLifeFactorType hangs from that in turn. The
        ' three lines must stay in this order.
        hrRepresentationMap = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18884), Resources2.StringLookup.GetString(18930), hrWorkType_NotDefined)
        ' hrServiceLifeFactorTypeEnum is depth three and takes fourteen table strings.
        hrServiceLifeFactorTypeEnum = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(18952), Resources2.StringLookup.GetString(19004), hrRepresentationMap)
        ' hrServiceLifeFactorType is depth four with one table string.
        hrServiceLifeFactorType = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19026), Resources2.StringLookup.GetString(19068), hrServiceLifeFactorTypeEnum)
        ' hrRatioMeasure is depth two and is named as parent by five later calls, so it must
        ' precede all of them.
        hrRatioMeasure = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19128), Resources2.StringLookup.GetString(19162), hrWorkType_NotDefined)
        ' hrProjectType_Hold is depth three, and its children follow on the next two lines.
        hrProjectType_Hold = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19184), Resources2.StringLookup.GetString(19214), hrRatioMeasure)
        ' hrProjectType_Release and hrProjectType_Complete are depth four.
        hrProjectType_Release = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19236), Resources2.StringLookup.GetString(19280), hrProjectType_Hold)
        hrProjectType_Complete = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19302), Resources2.StringLookup.GetString(19350), hrProjectType_Hold)
        ' hrPhysicalOrVirtualEnum is depth three with eight table strings and no children.
        hrPhysicalOrVirtualEnum = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19372), Resources2.StringLookup.GetString(19408), hrRatioMeasure)
        ' hrPhysicalOrVirtualTypes is depth three and the parent of hrPhysicalOrVirtual_Default
        ' and hrRationalBSplineSurfaceWithKnots.
        hrPhysicalOrVirtualTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19430), Resources2.StringLookup.GetString(19462), hrRatioMeasure)
        ' hrPhysicalOrVirtual_Default is depth four with two table strings.
        hrPhysicalOrVirtual_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19484), Resources2.StringLookup.GetString(19532), hrPhysicalOrVirtualTypes)

        ' hrRationalBSplineSurfaceWithKnots is depth four with one table string.
        hrRationalBSplineSurfaceWithKnots = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19574), Resources2.StringLookup.GetString(19638), hrPhysicalOrVirtualTypes)
        ' hrZoneType_NotDefined is depth three with two table strings.
        hrZoneType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19696), Resources2.StringLookup.GetString(19732), hrRatioMeasure)
        ' hrPredefinedDimensionSymbol on the next line hangs from hrOwnerType_Destruction. It is
        ' the last node created below hrWorkType_NotDefined.
        hrOwnerType_Destruction = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19754), Resources2.StringLookup.GetString(19784), hrRatioMeasure)
        ' hrPredefinedDimensionSymbol is depth four: root, hrWorkType_NotDefined, hrRatioMeasure,
        ' hrOwnerType_Destruction, this node.
        hrPredefinedDimensionSymbol = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19806), Resources2.StringLookup.GetString(19860), hrOwnerType_Destruction)
        ' From here to the end, every creation call except hrProcess_Default and the two outlet
        ' nodes passes system, so these nodes are depth one.
        hrPredefinedTextFont = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19882), Resources2.StringLookup.GetString(19926), system)
        hrConstraintRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(19982), Resources2.StringLookup.GetString(20052), system)
        hrDistributionControlElementResourceRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20108), Resources2.StringLookup.GetString(20140), system)
        ' hrColumnType_NotDefined takes two table strings and is a root sibling of hrColumnTypes.
        hrColumnType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20194), Resources2.StringLookup.GetString(20262), system)

        ' hrProcessTypes receives no table entries. It is only the parent of hrProcess_Default,
        ' and hrProcess_Default is the parent of hrOutletType_Nozzle and hrOutletType_Sprinkler.
        hrProcessTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20316), Resources2.StringLookup.GetString(20354), system)
        ' Depends on hrProcessTypes from the line above. The next two lines depend on this node.
        hrProcess_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20408), Resources2.StringLookup.GetString(20458), hrProcessTypes)
        ' hrOutletType_Nozzle and hrOutletType_Sprinkler are depth three: root, hrProcessTypes,
        ' hrProcess_Default, this node. Each takes one table string.
        hrOutletType_Nozzle = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20512), Resources2.StringLookup.GetString(20586), hrProcess_Default)
        hrOutletType_Sprinkler = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20640), Resources2.StringLookup.GetString(20700), hrProcess_Default)
        ' hrColumnType_UserDefined is also a root child, with one table string.
        hrColumnType_UserDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20754), Resources2.StringLookup.GetString(20804), system)
        hrDistributionElementGroupRelationship = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20874), Resources2.StringLookup.GetString(20928), system)
        ' hrFillAreaStyle takes two table strings, and hrTextStyleWithBoxCharacteristics on the
        ' next line takes one.
        hrFillAreaStyle = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(20998), Resources2.StringLookup.GetString(21046), system)
        hrTextStyleWithBoxCharacteristics = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21116), Resources2.StringLookup.GetString(21174), system)
        hrElectricFlowStorageDeviceType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21244), Resources2.StringLookup.GetString(21282), system)
        ' hrActuatorType_NotDefined, hrSensorType_NotDefined and hrWindowType_NotDefined each take
        ' one table string.
        hrActuatorType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21352), Resources2.StringLookup.GetString(21372), system)
        hrSensorType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21412), Resources2.StringLookup.GetString(21438), system)
        hrWindowType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21478), Resources2.StringLookup.GetString(21534), system)

        ' hrCurveFont and hrCurtainWallType_NotDefined take one table string each.
        hrCurveFont = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21604), Resources2.StringLookup.GetString(21650), system)
        hrCurtainWallType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21720), Resources2.StringLookup.GetString(21792), system)
        ' hrBooleanResult takes two table strings, and hrRepresentationItem on the next line takes
        ' one.
        hrBooleanResult = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21862), Resources2.StringLookup.GetString(21906), system)
        hrRepresentationItem = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(21976), Resources2.StringLookup.GetString(22012), system)
        ' hrObjectTypes takes two table strings and hrObject_Default one.
        hrObjectTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(22082), Resources2.StringLookup.GetString(22112), system)
        hrObject_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(22158), Resources2.StringLookup.GetString(22230), system)
        ' hrLampTypes and hrLampType_Default take one table string each.
        hrLampTypes = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(22276), Resources2.StringLookup.GetString(22316), system)
        hrLampType_Default = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(22362), Resources2.StringLookup.GetString(22400), system)
        hrLabor_Productivity = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(22440), Resources2.StringLookup.GetString(22492), system)
        ' This is the last creation call. Every AddClassificationToTable call below reads only
        ' variables assigned on or above this line, so the whole table block must stay after it.
        hrRailingType_NotDefined = GetInheritanceHierarchyClassification(model, Resources2.StringLookup.GetString(22562), Resources2.StringLookup.GetString(22618), system)

        ' From here on, each call pairs one looked-up string with an existing classification in
        ' this model. The calls create no classifications, and several strings can point at the
        ' same one: the 556 calls below target far fewer distinct classifications. Lookup indices
        ' keep rising past the last creation index, 22618, with the first index here being 22682.
        ' No index in this method is passed twice.
        AddClassificationToTable(Resources2.StringLookup.GetString(22682), hrPropertyTypes, model)
        ' Two consecutive entries go to hrPremissionTypes. Many-to-one pairings like this are
        ' common below, for example six entries to hrOpeningElementType_Shaft and eighteen to
        ' hrBoundaryRepresentationModelShape.
        AddClassificationToTable(Resources2.StringLookup.GetString(22710), hrPremissionTypes, model)
        ' Table calls pass the string first, the target classification second and the model last.
        ' Creation calls use the opposite order, with the model first.
        AddClassificationToTable(Resources2.StringLookup.GetString(22746), hrPremissionTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(22784), hrProductTypes, model)
        ' Both entries go to hrProductType_Default, not to hrProductTypes on the line above.
        AddClassificationToTable(Resources2.StringLookup.GetString(22816), hrProductType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(22844), hrProductType_Default, model)
        ' From here through hrLaborResourceType_Default, the targets mostly alternate between a
        ' Types node and its _Default sibling.
        AddClassificationToTable(Resources2.StringLookup.GetString(22902), hrSpatialZoneTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(22960), hrSpatialZoneType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(22986), hrConstructionEquipmentResourceTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23046), hrConstructionEquipmentResourceType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23112), hrConstructionProductResourceTypes, model)
        ' Three entries target hrConstructionProductResourceType_Default, which is also the parent
        ' of hrMoldTypes. Those entries stay on the parent node and are not copied to hrMoldTypes.
        AddClassificationToTable(Resources2.StringLookup.GetString(23162), hrConstructionProductResourceType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23214), hrConstructionProductResourceType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23266), hrConstructionProductResourceType_Default, model)
        ' hrMoldTypes and hrMoldType_Default each take one string, though they sit in different
        ' branches.
        AddClassificationToTable(Resources2.StringLookup.GetString(23318), hrMoldTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23384), hrMoldType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23418), hrTaskTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23456), hrTaskType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23502), hrWallTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23572), hrWallType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23626), hrCurtainWallTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23690), hrCurtainWallType_Default, model)
        ' hrDoorTypes appears both before and after its child hrDoorType_Default, so table order
        ' here is not grouped by node.
        AddClassificationToTable(Resources2.StringLookup.GetString(23718), hrDoorTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23774), hrDoorTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23830), hrDoorType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23894), hrDoorTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(23948), hrDoorTypes, model)
        ' hrWindowTypes takes two strings in a row, and its root sibling hrWindowType_Default
        ' takes one.
        AddClassificationToTable(Resources2.StringLookup.GetString(24008), hrWindowTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24030), hrWindowTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24058), hrWindowType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24134), hrBeamTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24216), hrBeamType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24270), hrColumnTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24340), hrColumnType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24390), hrMemberTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24428), hrMemberType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24486), hrPlateTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24538), hrPlateType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24570), hrSlabTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24602), hrSlabType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24648), hrRoofTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24698), hrRoofType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24756), hrCoveringTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24804), hrCoveringType_Default, model)
        ' hrStairTypes gets three entries, and hrStairType_Default gets the next seven.
        AddClassificationToTable(Resources2.StringLookup.GetString(24876), hrStairTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(24944), hrStairTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25010), hrStairTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25046), hrStairType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25102), hrStairType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25146), hrStairType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25210), hrStairType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25278), hrStairType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25334), hrStairType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25394), hrStairType_Default, model)
        ' The railing, ramp and ramp-flight pairs each take one string per node.
        AddClassificationToTable(Resources2.StringLookup.GetString(25436), hrRailingTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25462), hrRailingType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25520), hrRampTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25566), hrRampType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25618), hrRampFlightTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25680), hrRampFlightType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25708), hrProjectOrderTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25734), hrProjectOrderType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25812), hrSubContractResourceTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25848), hrSubContractResourceType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25890), hrLaborResourceTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(25942), hrLaborResourceType_Default, model)
        ' Five hrWorkTypes strings come before the two hrWorkType_Default strings, and four more
        ' follow them.
        AddClassificationToTable(Resources2.StringLookup.GetString(25976), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26038), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26076), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26136), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26204), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26270), hrWorkType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26352), hrWorkType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26428), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26488), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26558), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26618), hrWorkTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26658), hrWorkTaskTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26698), hrWorkTaskType_Default, model)
        ' hrZoneTypes takes three consecutive strings, then hrZoneType_Default takes two.
        AddClassificationToTable(Resources2.StringLookup.GetString(26732), hrZoneTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26782), hrZoneTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26830), hrZoneTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26852), hrZoneType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26888), hrZoneType_Default, model)
        ' Each of the three space nodes takes one string.
        AddClassificationToTable(Resources2.StringLookup.GetString(26926), hrSpaceTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(26960), hrSpaceType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27018), hrSpaceType_NotDefined, model)
        ' hrOpeningElementTypes, _Default and _Opening take one string each before the shaft
        ' strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(27052), hrOpeningElementTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27074), hrOpeningElementType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27126), hrOpeningElementType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27182), hrOpeningElementType_Shaft, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27216), hrOpeningElementType_Shaft, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27252), hrOpeningElementType_Shaft, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27290), hrOpeningElementType_Shaft, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27324), hrOpeningElementType_Shaft, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27362), hrOpeningElementType_Shaft, model)
        ' Each entry here names one of the four children of hrWallSubtypes. hrWallSubtypes itself
        ' never appears as a target.
        AddClassificationToTable(Resources2.StringLookup.GetString(27400), hrWallType_Elementedwall, model)
        ' This string goes to hrWallType_Solidwall. hrCurtainWallType_Solidwall, targeted further
        ' down, is a different node.
        AddClassificationToTable(Resources2.StringLookup.GetString(27462), hrWallType_Solidwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27530), hrWallType_Plumbingwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27590), hrWallType_Plumbingwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27654), hrWallType_Plumbingwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27716), hrWallType_Elevatorshaftwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27782), hrWallType_Elevatorshaftwall, model)
        ' Curtain-wall targets split as follows: two entries to hrCurtainWallType_Solidwall, five
        ' to hrCurtainWallType_Polygonalwall, one to hrCurtainWallType_Shearwall and three to
        ' hrCurtainWallType_Elevatorshaftwall.
        AddClassificationToTable(Resources2.StringLookup.GetString(27828), hrCurtainWallType_Solidwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27892), hrCurtainWallType_Solidwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27954), hrCurtainWallType_Polygonalwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(27984), hrCurtainWallType_Polygonalwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28020), hrCurtainWallType_Polygonalwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28054), hrCurtainWallType_Polygonalwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28086), hrCurtainWallType_Polygonalwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28114), hrCurtainWallType_Shearwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28178), hrCurtainWallType_Elevatorshaftwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28230), hrCurtainWallType_Elevatorshaftwall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28304), hrCurtainWallType_Elevatorshaftwall, model)
        ' Door strings interleave parent and children. hrDoorType_Door takes four, and
        ' hrDoorType_Gate and hrDoorType_Trapdoor take one each.
        AddClassificationToTable(Resources2.StringLookup.GetString(28358), hrDoorType_Door, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28418), hrDoorType_Gate, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28484), hrDoorType_Door, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28540), hrDoorType_Trapdoor, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28590), hrDoorType_Door, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28638), hrDoorType_Door, model)
        ' hrDoorType_Opening collects twelve strings in this stretch. They are broken up by one
        ' string each for hrWindowType_Window and hrWindowType_Skylight and two for
        ' hrOpeningType_Door.
        AddClassificationToTable(Resources2.StringLookup.GetString(28682), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28724), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28766), hrWindowType_Window, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28820), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28880), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28940), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(28984), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29026), hrWindowType_Skylight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29088), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29130), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29178), hrOpeningType_Door, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29238), hrOpeningType_Door, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29300), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29342), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29390), hrDoorType_Opening, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29432), hrDoorType_Opening, model)
        ' hrBeamType_Joist takes two strings, one before and one after the strings for
        ' hrBeamType_Lintel and hrMemberType_Brace.
        AddClassificationToTable(Resources2.StringLookup.GetString(29474), hrBeamType_Joist, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29532), hrBeamType_Lintel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29596), hrMemberType_Brace, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29670), hrBeamType_Joist, model)
        ' hrMemberType_Beam takes one string, ahead of the run for its child.
        AddClassificationToTable(Resources2.StringLookup.GetString(29730), hrMemberType_Beam, model)
        ' Six entries go to hrColumnType_Column, the node under hrMemberType_Beam.
        AddClassificationToTable(Resources2.StringLookup.GetString(29770), hrColumnType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29820), hrColumnType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29876), hrColumnType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29920), hrColumnType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(29974), hrColumnType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30022), hrColumnType_Column, model)
        ' From hrMemberType_Chord to hrMemberType_Post, each of these root-level member nodes
        ' takes exactly one string.
        AddClassificationToTable(Resources2.StringLookup.GetString(30068), hrMemberType_Chord, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30138), hrMemberType_Collar, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30208), hrMemberType_Member, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30256), hrMemberType_Mullion, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30312), hrMemberType_Plate, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30374), hrMemberType_Post, model)
        ' hrMemberType_Purlin takes one string, then its children hrMemberType_Truss and
        ' hrMemberType_Rafter take two and one.
        AddClassificationToTable(Resources2.StringLookup.GetString(30404), hrMemberType_Purlin, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30442), hrMemberType_Truss, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30490), hrMemberType_Truss, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30544), hrMemberType_Rafter, model)
        ' hrMemberType_Stringer takes two strings, and its child hrMemberType_Strut takes one.
        AddClassificationToTable(Resources2.StringLookup.GetString(30594), hrMemberType_Stringer, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30646), hrMemberType_Stringer, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30716), hrMemberType_Strut, model)
        ' hrMemberType_Stud's twenty strings start here. They are spread over the next long
        ' stretch and interleaved with strings for its descendants.
        AddClassificationToTable(Resources2.StringLookup.GetString(30792), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30838), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30882), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30918), hrPlateType_Sheet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(30970), hrMemberType_Stud, model)
        ' hrPlateType_Cladding_Panel takes two strings around the one for its child
        ' hrPlateType_Curtain_Panel, and hrPlateType_Shear_Panel follows with one.
        AddClassificationToTable(Resources2.StringLookup.GetString(31002), hrPlateType_Cladding_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31078), hrPlateType_Curtain_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31174), hrPlateType_Cladding_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31250), hrPlateType_Shear_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31346), hrMemberType_Stud, model)
        ' Five entries go to hrMemberType_Column, a child of hrMemberType_Stud.
        AddClassificationToTable(Resources2.StringLookup.GetString(31398), hrMemberType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31418), hrMemberType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31464), hrMemberType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31508), hrMemberType_Column, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31560), hrMemberType_Column, model)
        ' The roof entries target every level of the chain under hrPlateType_Web:
        ' hrRoofType_Hiproof, hrRoofType_Gableroof, hrRoofType_Shedroof, hrRoofType_Butterflyroof
        ' and hrRoofType_Flatroof, and then hrPlateType_Web itself three times.
        AddClassificationToTable(Resources2.StringLookup.GetString(31582), hrRoofType_Hiproof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31614), hrRoofType_Gableroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31662), hrRoofType_Shedroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31700), hrRoofType_Butterflyroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31742), hrRoofType_Shedroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31768), hrRoofType_Shedroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31802), hrRoofType_Flatroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31824), hrRoofType_Flatroof, model)
        ' hrPlateType_Web takes its three strings after its roof descendants have taken theirs.
        AddClassificationToTable(Resources2.StringLookup.GetString(31848), hrPlateType_Web, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31866), hrPlateType_Web, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31902), hrPlateType_Web, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31938), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(31974), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32002), hrMemberType_Stud, model)
        ' hrRoofType_Mansardroof takes two strings that bracket the four for its child
        ' hrMemberType_Shear_Panel.
        AddClassificationToTable(Resources2.StringLookup.GetString(32046), hrRoofType_Mansardroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32114), hrMemberType_Shear_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32156), hrMemberType_Shear_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32200), hrMemberType_Shear_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32240), hrMemberType_Shear_Panel, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32280), hrRoofType_Mansardroof, model)
        ' Five consecutive strings go to hrMemberType_Stud.
        AddClassificationToTable(Resources2.StringLookup.GetString(32342), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32394), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32446), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32520), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32566), hrMemberType_Stud, model)
        ' hrPlateType_Curtain_Wall takes one string between two hrMemberType_Stud strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(32600), hrPlateType_Curtain_Wall, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32644), hrMemberType_Stud, model)
        ' Six ramp-flight entries are split between the two straight-ramp nodes: two to
        ' hrRampFlightType_Ramp_Double_Straight and four to hrRampFlightType_Ramp_Single_Straight.
        AddClassificationToTable(Resources2.StringLookup.GetString(32682), hrRampFlightType_Ramp_Double_Straight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32720), hrRampFlightType_Ramp_Double_Straight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32780), hrRampFlightType_Ramp_Single_Straight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32826), hrRampFlightType_Ramp_Single_Straight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32880), hrRampFlightType_Ramp_Single_Straight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(32934), hrRampFlightType_Ramp_Single_Straight, model)
        ' hrSlabType_Floor_slab takes one string. Its parent hrRampFlightType_Ramp_Single_Straight
        ' took the four just above.
        AddClassificationToTable(Resources2.StringLookup.GetString(32986), hrSlabType_Floor_slab, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33026), hrMemberType_Stud, model)
        ' hrCoveringType_Roofing takes one string, and hrCoveringType_Wrapping takes three.
        AddClassificationToTable(Resources2.StringLookup.GetString(33084), hrCoveringType_Roofing, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33142), hrCoveringType_Wrapping, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33180), hrCoveringType_Wrapping, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33222), hrCoveringType_Wrapping, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33264), hrMemberType_Stud, model)
        ' hrStairType_SpiralStair takes one string, and hrStairType_FreeformStair takes three.
        AddClassificationToTable(Resources2.StringLookup.GetString(33298), hrStairType_SpiralStair, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33326), hrStairType_FreeformStair, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33364), hrStairType_FreeformStair, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33398), hrStairType_FreeformStair, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33436), hrMemberType_Stud, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33474), hrMemberType_Stud, model)
        ' hrRampFlightType_Ramp_Spiral takes one string here and a second after its child
        ' hrStairFlightType_SpiralStairFlight. hrRampFlightType_Ramp_Freeform takes two in
        ' between.
        AddClassificationToTable(Resources2.StringLookup.GetString(33528), hrRampFlightType_Ramp_Spiral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33554), hrRampFlightType_Ramp_Freeform, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33586), hrRampFlightType_Ramp_Freeform, model)
        ' Three entries go to hrStairFlightType_SpiralStairFlight, which hangs from
        ' hrRampFlightType_Ramp_Spiral. The next line targets that parent directly.
        AddClassificationToTable(Resources2.StringLookup.GetString(33636), hrStairFlightType_SpiralStairFlight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33680), hrStairFlightType_SpiralStairFlight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33724), hrStairFlightType_SpiralStairFlight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33786), hrRampFlightType_Ramp_Spiral, model)
        ' In the hrPremissionType_AccessPermit group, the parent takes one string,
        ' hrRailingType_Guardrail two, hrPremissionType_AccessRequest one and
        ' hrPremissionType_Default two.
        AddClassificationToTable(Resources2.StringLookup.GetString(33824), hrPremissionType_AccessPermit, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33862), hrRailingType_Guardrail, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33906), hrRailingType_Guardrail, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33966), hrPremissionType_AccessRequest, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(33986), hrPremissionType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34044), hrPremissionType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34092), hrMemberType_Stud, model)
        ' hrStairFlightType_Default takes one string, and the next line is the last string for
        ' hrMemberType_Stud.
        AddClassificationToTable(Resources2.StringLookup.GetString(34124), hrStairFlightType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34176), hrMemberType_Stud, model)
        ' hrMemberType_Stiffener takes its only two strings here, after every string for its child
        ' hrMemberType_Stud.
        AddClassificationToTable(Resources2.StringLookup.GetString(34198), hrMemberType_Stiffener, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34228), hrMemberType_Stiffener, model)
        ' hrPlateType_Standard takes five strings spread through this block. hrGroupType_Default
        ' takes two, hrZoneType_Standard and hrMemberType_Pile one each, and hrSlabType_Standard
        ' none.
        AddClassificationToTable(Resources2.StringLookup.GetString(34258), hrPlateType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34318), hrGroupType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34356), hrGroupType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34396), hrPlateType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34462), hrPlateType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34526), hrPlateType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34588), hrZoneType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34630), hrMemberType_Pile, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34688), hrPlateType_Standard, model)
        ' hrSlabType_Pavement's seven strings are interleaved with strings for each of its six
        ' covering children.
        AddClassificationToTable(Resources2.StringLookup.GetString(34746), hrSlabType_Pavement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34788), hrCoveringType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34820), hrCoveringType_Standard, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34848), hrSlabType_Pavement, model)
        ' hrCoveringType_Ceiling takes three strings, and hrCoveringType_Flooring and
        ' hrCoveringType_Cladding later take one each.
        AddClassificationToTable(Resources2.StringLookup.GetString(34866), hrCoveringType_Ceiling, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34894), hrCoveringType_Ceiling, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34928), hrCoveringType_Ceiling, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34952), hrSlabType_Pavement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(34970), hrCoveringType_Flooring, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35002), hrSlabType_Pavement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35030), hrCoveringType_Cladding, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35068), hrSlabType_Pavement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35086), hrCoveringType_Insulation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35112), hrCoveringType_Insulation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35138), hrCoveringType_Insulation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35168), hrSlabType_Pavement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35186), hrSlabType_Pavement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35208), hrCoveringType_Membrane, model)
        ' hrCoveringType_Sleeving, the root-level covering node, takes one string.
        AddClassificationToTable(Resources2.StringLookup.GetString(35240), hrCoveringType_Sleeving, model)
        ' This is the first of three strings for hrConstructionResourceType_Default. The other two
        ' come later, each between strings for its descendants.
        AddClassificationToTable(Resources2.StringLookup.GetString(35284), hrConstructionResourceType_Default, model)
        ' hrPlacingType_Default takes one string.
        AddClassificationToTable(Resources2.StringLookup.GetString(35304), hrPlacingType_Default, model)
        ' The consecutive run that starts here is the whole of hrCompoundPlaneAngleMeasure's share
        ' of the table.
        AddClassificationToTable(Resources2.StringLookup.GetString(35330), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35366), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35412), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35438), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35472), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35516), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35560), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35606), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35628), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35662), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35708), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35756), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35788), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35822), hrCompoundPlaneAngleMeasure, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35868), hrProjectType_Issue, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35894), hrProjectType_Issue, model)
        ' The second string for hrConstructionResourceType_Default sits between the strings for
        ' two of its descendants.
        AddClassificationToTable(Resources2.StringLookup.GetString(35928), hrConstructionResourceType_Default, model)
        ' hrProjectOrderType_Variation takes six strings in a row, plus one more after the two for
        ' its child hrProjectType_Variation.
        AddClassificationToTable(Resources2.StringLookup.GetString(35948), hrProjectOrderType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35968), hrProjectOrderType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(35996), hrProjectOrderType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36024), hrProjectOrderType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36072), hrProjectOrderType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36124), hrProjectOrderType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36146), hrProjectType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36190), hrProjectType_Variation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36246), hrProjectOrderType_Variation, model)
        ' hrProjectType_Default and its child hrResourceType_Default each take two strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(36264), hrProjectType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36292), hrProjectType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36310), hrResourceType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36328), hrResourceType_Default, model)
        ' hrPresentationStyleAssignment takes the first of its three strings here.
        AddClassificationToTable(Resources2.StringLookup.GetString(36360), hrPresentationStyleAssignment, model)
        ' hrTextLiteral takes one string here, seventeen in a row after the hrRailingType_Handrail
        ' strings, and one more after hrBooleanExpression's, nineteen in all.
        AddClassificationToTable(Resources2.StringLookup.GetString(36390), hrTextLiteral, model)
        ' hrMeasureWithUnit takes one string, and its child hrRailingType_Handrail takes four.
        AddClassificationToTable(Resources2.StringLookup.GetString(36408), hrMeasureWithUnit, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36456), hrRailingType_Handrail, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36494), hrRailingType_Handrail, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36534), hrRailingType_Handrail, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36556), hrRailingType_Handrail, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36590), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36640), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36662), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36688), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36720), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36738), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36762), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36784), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36802), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36822), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36846), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36864), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36894), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36912), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36930), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36950), hrTextLiteral, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(36982), hrTextLiteral, model)
        ' hrBooleanExpression takes one string between hrTextLiteral strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(37000), hrBooleanExpression, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37042), hrTextLiteral, model)
        ' hrSurfaceReinforcementAreaSystem takes seven strings spread over the next stretch,
        ' placed between the strings for its descendants.
        AddClassificationToTable(Resources2.StringLookup.GetString(37064), hrSurfaceReinforcementAreaSystem, model)
        ' hrTrimmedCurve takes two strings, its child hrPropertySet nine, and its grandchild
        ' hrPriorRelationship one.
        AddClassificationToTable(Resources2.StringLookup.GetString(37112), hrTrimmedCurve, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37174), hrTrimmedCurve, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37230), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37292), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37346), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37384), hrPriorRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37444), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37476), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37518), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37550), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37594), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37628), hrPropertySet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37676), hrSurfaceReinforcementAreaSystem, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37720), hrSurfaceReinforcementAreaSystem, model)
        ' hrManifoldSolidBrepShapeRepresentation takes two strings, and its child
        ' hrProcessRelationship takes one.
        AddClassificationToTable(Resources2.StringLookup.GetString(37760), hrManifoldSolidBrepShapeRepresentation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37804), hrManifoldSolidBrepShapeRepresentation, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37830), hrProcessRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(37876), hrSurfaceReinforcementAreaSystem, model)
        ' hrProperty_EnumeratedValue and hrElectricalDemandRelationship each get their own entries
        ' here. Their shared parent, hrProperty_Set_Template, gets none.
        AddClassificationToTable(Resources2.StringLookup.GetString(37918), hrProperty_EnumeratedValue, model)
        ' hrMaterialConstituent's two strings come before the one for its parent
        ' hrElectricalDemandRelationship.
        AddClassificationToTable(Resources2.StringLookup.GetString(37962), hrMaterialConstituent, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38008), hrMaterialConstituent, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38054), hrElectricalDemandRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38092), hrSurfaceReinforcementAreaSystem, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38136), hrSurfaceReinforcementAreaSystem, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38178), hrSurfaceReinforcementAreaSystem, model)
        ' hrPresentationStyleAssignment takes its last two strings here, around the one for
        ' hrRepresentationContext.
        AddClassificationToTable(Resources2.StringLookup.GetString(38216), hrPresentationStyleAssignment, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38234), hrRepresentationContext, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38276), hrPresentationStyleAssignment, model)
        ' hrPriorRequirement takes four consecutive strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(38296), hrPriorRequirement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38322), hrPriorRequirement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38360), hrPriorRequirement, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38378), hrPriorRequirement, model)
        ' hrZShapeProfileDef gets three entries, alternating with one entry each for its two
        ' children, hrPropertyEnumeratedValue and hrPropertyBoundedValue.
        AddClassificationToTable(Resources2.StringLookup.GetString(38398), hrZShapeProfileDef, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38452), hrPropertyEnumeratedValue, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38520), hrZShapeProfileDef, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38574), hrPropertyBoundedValue, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38642), hrZShapeProfileDef, model)
        ' hrPropertyTableValue takes one string.
        AddClassificationToTable(Resources2.StringLookup.GetString(38694), hrPropertyTableValue, model)
        ' hrPresentationAppearanceAssignment takes three strings, hrPresentationStyleSelect two,
        ' and each child of hrPresentationStyleSelect one.
        AddClassificationToTable(Resources2.StringLookup.GetString(38750), hrPresentationAppearanceAssignment, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38810), hrPresentationAppearanceAssignment, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38870), hrPresentationAppearanceAssignment, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38934), hrPresentationStyleSelect, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(38986), hrLightIntensityDistribution, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39052), hrPresentationStyleSelect, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39108), hrResourcePropertyAssignment, model)
        ' This is the third and last string for hrConstructionResourceType_Default.
        AddClassificationToTable(Resources2.StringLookup.GetString(39178), hrConstructionResourceType_Default, model)
        ' Six entries go to hrPresentationStyleByContext. Its parent hrContextDependentMeasure is
        ' never a target.
        AddClassificationToTable(Resources2.StringLookup.GetString(39202), hrPresentationStyleByContext, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39270), hrPresentationStyleByContext, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39336), hrPresentationStyleByContext, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39400), hrPresentationStyleByContext, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39434), hrPresentationStyleByContext, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39470), hrPresentationStyleByContext, model)
        ' hrSiteType_Default and hrMeasureWithUnitSet each take one string, and
        ' hrResourceResourceRelationship takes the first of its two.
        AddClassificationToTable(Resources2.StringLookup.GetString(39518), hrSiteType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39548), hrMeasureWithUnitSet, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39580), hrResourceResourceRelationship, model)
        ' hrStructuralConnectionCondition takes twelve consecutive strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(39608), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39634), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39692), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39722), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39756), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39796), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39826), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39854), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39886), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39924), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39950), hrStructuralConnectionCondition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(39990), hrStructuralConnectionCondition, model)
        ' hrPropertyListValue takes three strings in all: this one and two more among the strings
        ' for its subtree further down.
        AddClassificationToTable(Resources2.StringLookup.GetString(40016), hrPropertyListValue, model)
        ' hrProjectedOrTrueLength takes five consecutive strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(40072), hrProjectedOrTrueLength, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40106), hrProjectedOrTrueLength, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40134), hrProjectedOrTrueLength, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40172), hrProjectedOrTrueLength, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40218), hrProjectedOrTrueLength, model)
        ' hrCladdingTypes takes one string, before the strings for its eight children.
        AddClassificationToTable(Resources2.StringLookup.GetString(40248), hrCladdingTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40318), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40376), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40406), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40438), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40464), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40500), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40538), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40580), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40632), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40676), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40728), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40766), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40810), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40848), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40896), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40936), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(40976), hrBoundaryRepresentationModelShape, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41014), hrBoundaryRepresentationModelShape, model)
        ' Seven entries go to hrPropertyConstraintRelationship and the next four to
        ' hrOrganizationRelationship. Both are children of hrCladdingTypes.
        AddClassificationToTable(Resources2.StringLookup.GetString(41064), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41110), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41140), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41196), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41232), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41282), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41330), hrPropertyConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41358), hrOrganizationRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41414), hrOrganizationRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41454), hrOrganizationRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41494), hrOrganizationRelationship, model)
        ' hrStairFlightTypes takes three strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(41534), hrStairFlightTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41572), hrStairFlightTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41596), hrStairFlightTypes, model)
        ' hrRampType_Ramp_Curved takes four strings and hrRampFlightType_Ramp_Curved two.
        AddClassificationToTable(Resources2.StringLookup.GetString(41622), hrRampType_Ramp_Curved, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41678), hrRampType_Ramp_Curved, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41720), hrRampType_Ramp_Curved, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41760), hrRampType_Ramp_Curved, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41800), hrRampFlightType_Ramp_Curved, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41868), hrRampFlightType_Ramp_Curved, model)
        ' Eleven consecutive entries go to hrBoundaryRepresentationTypes.
        AddClassificationToTable(Resources2.StringLookup.GetString(41894), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41934), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(41986), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42032), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42096), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42136), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42162), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42204), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42234), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42284), hrBoundaryRepresentationTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42328), hrBoundaryRepresentationTypes, model)
        ' hrRoofType_Hippedgableroof takes two strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(42372), hrRoofType_Hippedgableroof, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42414), hrRoofType_Hippedgableroof, model)
        ' hrGroupTypes takes two strings, alternating with one each for its two children.
        AddClassificationToTable(Resources2.StringLookup.GetString(42444), hrGroupTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42496), hrRampType_TwoStraightRun, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42548), hrGroupTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42582), hrRampFlightType_TwoStraightRunRampFlight, model)
        ' This is the second hrPropertyListValue string. The third comes after
        ' hrRampFlightType_ComplexTransition's.
        AddClassificationToTable(Resources2.StringLookup.GetString(42636), hrPropertyListValue, model)
        ' hrStairFlightType_WinderStairFlight takes two strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(42688), hrStairFlightType_WinderStairFlight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42724), hrStairFlightType_WinderStairFlight, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42786), hrRampFlightType_ComplexTransition, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42814), hrPropertyListValue, model)
        ' hrResourceResourceRelationship's second string sits far from its first, in the middle of
        ' unrelated targets.
        AddClassificationToTable(Resources2.StringLookup.GetString(42864), hrResourceResourceRelationship, model)
        ' hrServiceLifeFactorTypeEnum takes four strings, then one goes to its child
        ' hrServiceLifeFactorType, then ten more go to this node: fourteen in all.
        AddClassificationToTable(Resources2.StringLookup.GetString(42896), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42946), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(42994), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43034), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43076), hrServiceLifeFactorType, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43134), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43182), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43246), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43278), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43354), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43398), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43438), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43468), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43530), hrServiceLifeFactorTypeEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43584), hrServiceLifeFactorTypeEnum, model)
        ' hrProjectType_Hold gets six entries. Its children hrProjectType_Release and
        ' hrProjectType_Complete get one and three respectively.
        AddClassificationToTable(Resources2.StringLookup.GetString(43636), hrProjectType_Hold, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43680), hrProjectType_Release, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43724), hrProjectType_Hold, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43772), hrProjectType_Complete, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43812), hrProjectType_Complete, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43870), hrProjectType_Complete, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43922), hrProjectType_Hold, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(43966), hrProjectType_Hold, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44014), hrProjectType_Hold, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44062), hrProjectType_Hold, model)
        ' hrRatioMeasure takes one string, after the strings for hrProjectType_Hold and its
        ' children.
        AddClassificationToTable(Resources2.StringLookup.GetString(44112), hrRatioMeasure, model)
        ' Eight consecutive entries go to hrPhysicalOrVirtualEnum.
        AddClassificationToTable(Resources2.StringLookup.GetString(44148), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44208), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44260), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44324), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44380), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44432), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44482), hrPhysicalOrVirtualEnum, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44534), hrPhysicalOrVirtualEnum, model)
        ' hrPhysicalOrVirtualTypes takes eighteen strings: one here, five after the two for
        ' hrPhysicalOrVirtual_Default, and twelve after the one for
        ' hrRationalBSplineSurfaceWithKnots.
        AddClassificationToTable(Resources2.StringLookup.GetString(44604), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44652), hrPhysicalOrVirtual_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44708), hrPhysicalOrVirtual_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44782), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44840), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44882), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(44950), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45016), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45080), hrRationalBSplineSurfaceWithKnots, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45144), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45214), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45266), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45306), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45346), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45400), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45462), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45508), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45580), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45612), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45662), hrPhysicalOrVirtualTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45704), hrPhysicalOrVirtualTypes, model)
        ' hrZoneType_NotDefined takes two strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(45744), hrZoneType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45780), hrZoneType_NotDefined, model)
        ' hrOwnerType_Destruction takes two strings around the one for its child
        ' hrPredefinedDimensionSymbol.
        AddClassificationToTable(Resources2.StringLookup.GetString(45806), hrOwnerType_Destruction, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45860), hrPredefinedDimensionSymbol, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(45914), hrOwnerType_Destruction, model)
        ' From here on, the targets are the late root-level nodes and the process subtree, in the
        ' same order in which they were created.
        AddClassificationToTable(Resources2.StringLookup.GetString(45956), hrPredefinedTextFont, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46000), hrConstraintRelationship, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46070), hrDistributionControlElementResourceRelationship, model)
        ' hrColumnType_NotDefined takes two strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(46102), hrColumnType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46164), hrColumnType_NotDefined, model)
        ' hrProcess_Default gets five entries, alternating with one entry each for
        ' hrOutletType_Nozzle and hrOutletType_Sprinkler. hrProcessTypes gets none.
        AddClassificationToTable(Resources2.StringLookup.GetString(46228), hrProcess_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46288), hrProcess_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46348), hrProcess_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46422), hrOutletType_Nozzle, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46516), hrProcess_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46576), hrOutletType_Sprinkler, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46650), hrProcess_Default, model)
        ' hrColumnType_UserDefined and hrDistributionElementGroupRelationship take one string
        ' each.
        AddClassificationToTable(Resources2.StringLookup.GetString(46710), hrColumnType_UserDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46760), hrDistributionElementGroupRelationship, model)
        ' hrFillAreaStyle takes two strings, and hrTextStyleWithBoxCharacteristics one.
        AddClassificationToTable(Resources2.StringLookup.GetString(46814), hrFillAreaStyle, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46862), hrFillAreaStyle, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(46914), hrTextStyleWithBoxCharacteristics, model)
        ' Three entries go to hrElectricFlowStorageDeviceType_NotDefined. Most of the remaining
        ' root-level nodes receive one or two entries each.
        AddClassificationToTable(Resources2.StringLookup.GetString(46972), hrElectricFlowStorageDeviceType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47004), hrElectricFlowStorageDeviceType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47038), hrElectricFlowStorageDeviceType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47072), hrActuatorType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47092), hrSensorType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47118), hrWindowType_NotDefined, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47174), hrCurveFont, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47220), hrCurtainWallType_NotDefined, model)
        ' hrBooleanResult takes two strings.
        AddClassificationToTable(Resources2.StringLookup.GetString(47292), hrBooleanResult, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47354), hrBooleanResult, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47384), hrRepresentationItem, model)
        ' hrObjectTypes takes two strings, and hrObject_Default one.
        AddClassificationToTable(Resources2.StringLookup.GetString(47420), hrObjectTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47468), hrObjectTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47512), hrObject_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47584), hrLampTypes, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47624), hrLampType_Default, model)
        AddClassificationToTable(Resources2.StringLookup.GetString(47662), hrLabor_Productivity, model)
        ' hrRailingType_NotDefined, the last node created, is also the last target. Across the
        ' method, ten created nodes receive no table string, and each of those ten serves only as
        ' a parent.
        AddClassificationToTable(Resources2.StringLookup.GetString(47714), hrRailingType_NotDefined, model)

#End Region

    End Sub
End Class
End Namespace
