' Holds a flat table of string constants, each giving a one-sentence, human-readable description
' of one attribute of one IFC4 entity type. Every member is a Public Const String named
' Attribute_of_Entity, so callers reach a description through the compiled identifier rather than
' through any lookup at run time. No member holds mutable state or depends on call order. The
' class is declared Partial, so any other Partial declaration of AttributeDescriptions in the same
' assembly and namespace merges into this one type and shares its member names. In VB the
' Namespace statement is relative to the project's root namespace, so the type's full name also
' depends on that project setting.
Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class AttributeDescriptions
    ''' <summary>
    ''' The name is split into an attribute part and an entity part by the "_of_" segment: here the
    ''' attribute is AccessState and the entity is IfcSimplePropertyTemplate. A Public Const inside
    ''' a class is implicitly Shared, so it is read as
    ''' AttributeDescriptions.AccessState_of_IfcSimplePropertyTemplate with no instance. The
    ''' compiler copies the literal into every place that uses it, including other assemblies, so an
    ''' edited text only reaches those callers after they are rebuilt.
    ''' </summary>
    Public Const AccessState_of_IfcSimplePropertyTemplate As String = "Information about the access state of the property."
    ''' <summary>
    ''' The entries are kept in alphabetical order of the attribute part, compared without regard to
    ''' letter case. A new description belongs between its alphabetical neighbours, which is where a
    ''' maintainer searching the list will look for it. The position has no effect on the compiled
    ''' result, because constants are bound by name.
    ''' </summary>
    Public Const ActingRole_of_IfcRelAssignsToActor As String = "Role of the actor played within the context of the assignment to the object(s)."
    Public Const ActionSource_of_IfcStructuralLoadGroup As String = "Source of actions in the group."
    Public Const ActionType_of_IfcStructuralLoadGroup As String = "Type of actions in the group."
    ''' <summary>
    ''' ActualDate, ActualDuration, ActualFinish and ActualStart appear here for several
    ''' time-related entities (IfcEventTime, IfcTaskTime, IfcResourceTime). Where one attribute name
    ''' occurs on more than one entity, the entries sit next to each other with the entity names in
    ''' alphabetical order. IfcResourceTime therefore comes before IfcTaskTime in the ActualFinish
    ''' and ActualStart pairs.
    ''' </summary>
    Public Const ActualDate_of_IfcEventTime As String = "The date on which an event actually occurs."
    Public Const ActualDuration_of_IfcTaskTime As String = "The actual duration of the task."
    ''' <summary>
    ''' The resource and task entries for ActualFinish use different wording even though the
    ''' attribute name is the same. Each entity has its own constant, so the two texts can differ,
    ''' and changing one never changes the other. The same holds for every attribute name that
    ''' repeats across entities in this table.
    ''' </summary>
    Public Const ActualFinish_of_IfcResourceTime As String = "Indicates the time when the resource actually finished working."
    Public Const ActualFinish_of_IfcTaskTime As String = "The date on which a task is actually finished."
    Public Const ActualStart_of_IfcResourceTime As String = "Indicates the time when the resource actually started working."
    Public Const ActualStart_of_IfcTaskTime As String = "The date on which a task is actually started."
    Public Const ActualUsage_of_IfcResourceTime As String = "Indicates the actual amount of the resource used concurrently."
    Public Const ActualWork_of_IfcResourceTime As String = "Indicates the actual work performed by the resource as of the StatusTime."
    ''' <summary>
    ''' When a value is too long for the declaration line, it continues on the next line after the
    ''' equals sign by implicit line continuation. The continued text is still a single string
    ''' literal, so no concatenation happens and the member stays a compile-time constant. Constants
    ''' written on one line and constants split after the equals sign behave the same way.
    ''' </summary>
    Public Const AdditionalConditions_of_IfcRelConnectsStructuralMember As String =
        "Describes additional connection properties."
    ''' <summary>
    ''' Addresses is described for both IfcOrganization and IfcPerson, with slightly different
    ''' wording: "telecom" in one and "telecommunication" in the other. Each text belongs only to
    ''' its own constant. If a consumer needs identical wording for both, the two literals have to
    ''' be edited together, because nothing links them.
    ''' </summary>
    Public Const Addresses_of_IfcOrganization As String = "Postal and telecom addresses of an organization."
    Public Const Addresses_of_IfcPerson As String = "Postal and telecommunication addresses of a person."
    Public Const AddressLines_of_IfcPostalAddress As String = "The postal address."
    ''' <summary>
    ''' Blank lines between entries carry no meaning. The compiler ignores them, and they do not
    ''' group constants or affect their order or visibility. Inserting or removing blank lines is
    ''' therefore safe anywhere in the class body.
    ''' </summary>
    Public Const AgreementFlag_of_IfcHalfSpaceSolid As String =
        "The agreement flag is TRUE if the normal to the BaseSurface points away from the material of the IfcHalfSpaceSolid."

    ''' <summary>
    ''' This description and several other light-source entries keep a leading "Definition from ..."
    ''' phrase inside the literal itself. Code that shows the description verbatim shows that phrase
    ''' too. Code that wants only the sentence after the colon has to strip it itself, because the
    ''' stored value contains no separate field for it.
    ''' </summary>
    Public Const AmbientIntensity_of_IfcLightSource As String =
        "Definition from VRML97 - ISO/IEC 14772-1:1997: The ambientIntensity specifies the intensity of the ambient emission from the light."
    ''' <summary>
    ''' AmountOfSubstanceExponent is the first of the IfcDimensionalExponents entries. The others
    ''' (ElectricCurrentExponent, LengthExponent, LuminousIntensityExponent, MassExponent,
    ''' ThermodynamicTemperatureExponent, TimeExponent) are spread through the list by alphabetical
    ''' order instead of being kept together. Finding every exponent description means searching for
    ''' the entity suffix, not reading a block.
    ''' </summary>
    Public Const AmountOfSubstanceExponent_of_IfcDimensionalExponents As String =
        "The power of the amount of substance base quantity."
    Public Const AnchorageSlip_of_IfcTendon As String =
        "The deformation of an anchor or slippage of tendons when the prestressing device is released."
    ''' <summary>
    ''' Angle, Axis and AxisLine are listed separately for IfcRevolvedAreaSolid, because each
    ''' attribute of an entity gets its own constant. Renaming the attribute part of one identifier
    ''' breaks every caller that refers to the old name at compile time. This is unlike an edit to
    ''' the text, which compiles without complaint.
    ''' </summary>
    Public Const Angle_of_IfcRevolvedAreaSolid As String = "The angle through which the sweep will be made."
    Public Const ApplicableDate_of_IfcAppliedValue As String = "The date on or from which an applied value is applicable."

    ''' <summary>
    ''' ApplicableEntity and ApplicableOccurrence use the same pattern, "The attribute optionally
    ''' defines the data type of ...". They belong to different entities (IfcPropertySetTemplate and
    ''' IfcTypeObject). They are kept apart by the alphabetical rule, because their attribute names
    ''' differ after "Applicable".
    ''' </summary>
    Public Const ApplicableEntity_of_IfcPropertySetTemplate As String =
        "The attribute optionally defines the data type of the applicable type or occurrence object, to which the assigned property set template can relate."

    Public Const ApplicableOccurrence_of_IfcTypeObject As String =
        "The attribute optionally defines the data type of the occurrence object, to which the assigned type object can relate."

    ''' <summary>
    ''' The three IfcApplication attributes, ApplicationDeveloper, ApplicationFullName and
    ''' ApplicationIdentifier, sit together only because their attribute names share the prefix
    ''' "Application". Version_of_IfcApplication, which describes the same entity, is near the end
    ''' of the list under V.
    ''' </summary>
    Public Const ApplicationDeveloper_of_IfcApplication As String = "Name of the application developer."

    Public Const ApplicationFullName_of_IfcApplication As String =
        "The full name of the application as specified by the application developer."

    Public Const ApplicationIdentifier_of_IfcApplication As String = "Short identifying name for the application."
    ''' <summary>
    ''' AppliedCondition is listed for two entities with different texts. The connection entry is
    ''' much longer than the member-relationship entry. Both identifiers are legal side by side
    ''' because their entity parts differ. Two members whose whole names matched would not compile,
    ''' and in VB that includes names that differ only in letter case.
    ''' </summary>
    Public Const AppliedCondition_of_IfcRelConnectsStructuralMember As String =
        "Conditions which define the connections properties."
    Public Const AppliedCondition_of_IfcStructuralConnection As String =
        "Optional boundary conditions which define support conditions of this connection object, given in local coordinate directions of the connection object."

    Public Const AppliedLoad_of_IfcStructuralActivity As String =
        "Load or result resource object which defines the load type, direction, and load values."

    ''' <summary>
    ''' AppliedValue_of_IfcAppliedValue has the same word as both attribute and entity. The "_of_"
    ''' split still gives attribute AppliedValue and entity IfcAppliedValue, because the entity part
    ''' always starts with "Ifc" in this table. Other IfcAppliedValue attributes (ApplicableDate,
    ''' ArithmeticOperator, Category, Components, Condition and more) are spread through the list.
    ''' </summary>
    Public Const AppliedValue_of_IfcAppliedValue As String = "The extent or quantity or amount of an applied value."

    Public Const ApprovedObjects_of_IfcApproval As String =
        "Reference to the IfcRelAssociatesApproval instances associating this approval to objects (subtypes of IfcRoot"

    Public Const ApprovedResources_of_IfcApproval As String =
        "The set of relationships by which resource objects that are are approved by this approval are known."

    ''' <summary>
    ''' AreaValue has matching value descriptions for the other quantity entities: CountValue,
    ''' LengthValue, TimeValue, VolumeValue and WeightValue. Each follows the pattern "&lt;kind&gt;
    ''' measure value of this quantity." If a consumer shows these side by side and one is reworded,
    ''' the others keep the old pattern unless they are edited too.
    ''' </summary>
    Public Const AreaValue_of_IfcQuantityArea As String = "Area measure value of this quantity."
    Public Const ArithmeticOperator_of_IfcAppliedValue As String = "The arithmetic operator applied to component values."
    ''' <summary>
    ''' AssemblyPlace is described for IfcElementAssembly and IfcFurnitureType. The element-assembly
    ''' text adds "defined by an Enum", which the furniture-type text lacks. The difference exists
    ''' only in the literals and is not backed by any type information here.
    ''' </summary>
    Public Const AssemblyPlace_of_IfcElementAssembly As String =
        "A designation of where the assembly is intended to take place defined by an Enum."

    Public Const AssemblyPlace_of_IfcFurnitureType As String =
        "A designation of where the assembly is intended to take place."

    Public Const AssignedItems_of_IfcPresentationLayerAssignment As String =
        "The set of layered items, which are assigned to this layer."

    ''' <summary>
    ''' Several attributes described in this table are relationship references: the text speaks of
    ''' an "Inverse relationship" or a "Reference to the ... relationship". The constant is only
    ''' prose. Nothing in this class resolves or validates the relationship it names.
    ''' </summary>
    Public Const AssignedStructuralActivity_of_IfcStructuralItem As String =
        "Inverse relationship to all structural activities (i.e. to actions or reactions) which are assigned to this structural member."

    Public Const AssignedToFlowElement_of_IfcDistributionControlElement As String =
        "Reference through the relationship object to related distribution flow elements."

    Public Const AssignedToStructuralItem_of_IfcStructuralActivity As String =
        "Reference to the IfcRelConnectsStructuralActivity relationship by which activities are connected with structural items."

    Public Const AssociatedTo_of_IfcMaterialDefinition As String =
        "Use of the IfcMaterialDefinition subtypes within the material association of an element occurrence or element type."

    Public Const AssociatedTo_of_IfcMaterialUsageDefinition As String =
        "Use of the IfcMaterialUsageDefinition subtypes within the material association of an element occurrence."

    Public Const AttributeIdentifier_of_IfcReference As String =
        "Optionally identifies a direct or inverse attribute within an entity such as 'MaterialLayers'."

    ''' <summary>
    ''' Axis is described separately for five entities in a row, in alphabetical order of entity.
    ''' The two structural entries below have identical wording but remain separate constants. A
    ''' future change to one structural description does not carry over to the other.
    ''' </summary>
    Public Const Axis_of_IfcAxis1Placement As String = "The direction of the local Z axis."
    Public Const Axis_of_IfcAxis2Placement3D As String = "The exact direction of the local Z Axis."
    Public Const Axis_of_IfcRevolvedAreaSolid As String = "Axis about which revolution will take place."
    Public Const Axis_of_IfcStructuralCurveConnection As String =
        "Direction which is used in the definition of the local z axis."

    Public Const Axis_of_IfcStructuralCurveMember As String =
        "Direction which is used in the definition of the local z axis."

    ''' <summary>
    ''' Axis1 and Axis2 are keyed to IfcCartesianTransformationOperator, while Axis3 is keyed to
    ''' IfcCartesianTransformationOperator3D. The entity part follows the entity the description is
    ''' written for, not every subtype that may share the attribute. Code that builds an identifier
    ''' from a subtype name will not find these entries under the subtype.
    ''' </summary>
    Public Const Axis1_of_IfcCartesianTransformationOperator As String =
        "The direction used to determine U[1], the derived X axis direction."

    Public Const Axis2_of_IfcCartesianTransformationOperator As String =
        "The direction used to determine U[2], the derived Y axis direction."

    Public Const Axis3_of_IfcCartesianTransformationOperator3D As String =
        "The exact direction of U[3], the derived Z axis direction."

    ''' <summary>
    ''' AxisCurve, AxisTag, PartOfU, PartOfV, PartOfW and SameSense all describe IfcGridAxis. Only
    ''' the first two sit together here; the rest fall under P and S. Searching by the
    ''' "_of_IfcGridAxis" suffix finds every entry for that entity.
    ''' </summary>
    Public Const AxisCurve_of_IfcGridAxis As String =
        "Underlying curve which provides the geometry for this grid axis."

    ''' <summary>
    ''' AxisLine has entries for IfcRevolvedAreaSolid and IfcSurfaceOfRevolution, and AxisPosition
    ''' follows for the latter. All three sit after AxisCurve because the comparison ignores case
    ''' and "AxisC" sorts before "AxisL", which sorts before "AxisP".
    ''' </summary>
    Public Const AxisLine_of_IfcRevolvedAreaSolid As String = "The line of the axis of revolution."

    Public Const AxisLine_of_IfcSurfaceOfRevolution As String =
        "The line coinciding with the axis of revolution."

    Public Const AxisPosition_of_IfcSurfaceOfRevolution As String =
        "A point on the axis of revolution and the direction of the axis of revolution."

    Public Const AxisTag_of_IfcGridAxis As String = "The tag or name for this grid axis."

    Public Const BackgroundColour_of_IfcTextStyleForDefinedFont As String =
        "This property sets the background color of an element."

    ''' <summary>
    ''' BarCount opens the IfcReinforcementBarProperties attributes, which continue with BarSurface,
    ''' EffectiveDepth, NominalBarDiameter, SteelGrade and TotalCrossSectionArea further down. That
    ''' entity's entries are spread out in the same way as every other entity's.
    ''' </summary>
    Public Const BarCount_of_IfcReinforcementBarProperties As String =
        "The number of bars with identical nominal diameter and steel grade included in the specific reinforcement configuration."

    ''' <summary>
    ''' Several occurrence-level reinforcement attributes hold only the marker text "Deprecated."
    ''' The matching Type-level constant that follows carries the full description. For example,
    ''' BarLength_of_IfcReinforcingBar is followed by BarLength_of_IfcReinforcingBarType. A wording
    ''' change for the concept therefore belongs in the Type constant, while the occurrence constant
    ''' keeps the marker.
    ''' </summary>
    Public Const BarLength_of_IfcReinforcingBar As String = "Deprecated."
    Public Const BarLength_of_IfcReinforcingBarType As String = "The total length of the reinforcing bar."

    Public Const BarSurface_of_IfcReinforcementBarProperties As String =
        "Indicator for whether the bar surface is plain or textured."

    ''' <summary>
    ''' The BarSurface triple follows the same split: the IfcReinforcementBarProperties and
    ''' IfcReinforcingBarType entries carry the description, and the IfcReinforcingBar entry between
    ''' them holds only "Deprecated." Their entity order, Properties, then Bar, then BarType, comes
    ''' from the alphabetical rule.
    ''' </summary>
    Public Const BarSurface_of_IfcReinforcingBar As String = "Deprecated."

    Public Const BarSurface_of_IfcReinforcingBarType As String =
        "Indicator for whether the bar surface is plain or textured."

    ''' <summary>
    ''' BaseCosts and BaseQuantity each have an occurrence entry (IfcConstructionResource) and a
    ''' type entry (IfcConstructionResourceType). The texts differ within each pair; for instance,
    ''' only the type-level BaseCosts mentions environmental impacts. Each constant has to be read
    ''' on its own.
    ''' </summary>
    Public Const BaseCosts_of_IfcConstructionResource As String =
        "Indicates the unit costs for which accrued amounts should be calculated."

    Public Const BaseCosts_of_IfcConstructionResourceType As String =
        "Indicates the unit costs and environmental impacts for which accrued amounts should be calculated."

    Public Const BaseQuantity_of_IfcConstructionResource As String =
        "Identifies the base quantity consumed of the resource relative to assignments."

    Public Const BaseQuantity_of_IfcConstructionResourceType As String =
        "Identifies the quantity for which the BaseQuantityProduced applies."

    ''' <summary>
    ''' BaseSurface, BasisCurve and BasisSurface are three different attribute names, not spellings
    ''' of one name. They sort apart and have no connection in code. BasisCurve has four entities
    ''' and BasisSurface seven, each entity with its own constant.
    ''' </summary>
    Public Const BaseSurface_of_IfcHalfSpaceSolid As String = "Surface defining side of half space."
    Public Const BasisCurve_of_IfcOffsetCurve2D As String = "The curve that is being offset."
    Public Const BasisCurve_of_IfcOffsetCurve3D As String = "The curve that is being offset."
    ''' <summary>
    ''' BasisCurve_of_IfcPointOnCurve is tied to PointParameter_of_IfcPointOnCurve under P.
    ''' BasisSurface_of_IfcPointOnSurface is tied in the same way to PointParameterU and
    ''' PointParameterV. The constants describe attributes that work together but are not linked, so
    ''' related wording changes must be made by hand.
    ''' </summary>
    Public Const BasisCurve_of_IfcPointOnCurve As String = "The curve to which point parameter relates."
    Public Const BasisCurve_of_IfcTrimmedCurve As String = "The curve to be trimmed."
    Public Const BasisSurface_of_IfcCompositeCurveOnSurface As String = "The surface on which the composite curve is defined."
    Public Const BasisSurface_of_IfcCurveBoundedPlane As String = "The surface to be bound."
    Public Const BasisSurface_of_IfcCurveBoundedSurface As String = "The surface to be bounded."
    Public Const BasisSurface_of_IfcPcurve As String = ""

    Public Const BasisSurface_of_IfcPointOnSurface As String =
        "The surface to which the parameter values relate."

    Public Const BasisSurface_of_IfcRectangularTrimmedSurface As String = "Surface being trimmed."

    ''' <summary>
    ''' BeamWidthAngle for IfcLightSourceSpot keeps the same quoted-definition prefix as
    ''' AmbientIntensity and Intensity. The other spot-light entries, ConcentrationExponent,
    ''' Orientation and SpreadAngle, carry a different quoted prefix. A consumer that strips such
    ''' prefixes has to handle both forms.
    ''' </summary>
    Public Const BeamWidthAngle_of_IfcLightSourceSpot As String =
        "Definition from VRML97 - ISO/IEC 14772-1:1997: The beamWidth field specifies an inner solid angle in which the light source emits light at uniform full intensity."

    Public Const Benchmark_of_IfcMetric As String = "Enumeration that identifies the type of benchmark data."
    Public Const BenchmarkValues_of_IfcObjective As String = "A list of nested constraints."
    ''' <summary>
    ''' BendingParameters and BendingShapeCode each have a bar-type and a mesh-type entry. The
    ''' mesh-type texts add the condition "If this mesh type is bent rather than planar" in front of
    ''' the shared wording. The bar and mesh pairs sit next to each other because
    ''' "IfcReinforcingBarType" sorts before "IfcReinforcingMeshType".
    ''' </summary>
    Public Const BendingParameters_of_IfcReinforcingBarType As String = "Bending shape parameters."

    Public Const BendingParameters_of_IfcReinforcingMeshType As String =
        "If this mesh type is bent rather than planar, this attribute provides bending shape parameters."

    Public Const BendingShapeCode_of_IfcReinforcingBarType As String =
        "Shape code per a standard like ACI 315, ISO 3766, or a similar standard."

    Public Const BendingShapeCode_of_IfcReinforcingMeshType As String =
        "If this mesh type is bent rather than planar, this attribute provides a shape code per a standard like ACI 315, ISO 3766, or a similar standard."

    ''' <summary>
    ''' Blue, Green and Red of IfcColourRgb are spread under B, G and R. They form one colour triple
    ''' even though the list separates them.
    ''' </summary>
    Public Const Blue_of_IfcColourRgb As String = "The intensity of the blue colour component."

    ''' <summary>
    ''' The Bottom* entries for IfcAsymmetricIShapeProfileDef have mirrored Top* entries under T:
    ''' TopFlangeEdgeRadius, TopFlangeFilletRadius, TopFlangeSlope, TopFlangeThickness and
    ''' TopFlangeWidth. A wording change to one flange's description usually calls for the matching
    ''' change on the other flange, because the pairs are worded in parallel.
    ''' </summary>
    Public Const BottomFlangeEdgeRadius_of_IfcAsymmetricIShapeProfileDef As String =
        "Radius of the upper edges of the bottom flange."

    Public Const BottomFlangeFilletRadius_of_IfcAsymmetricIShapeProfileDef As String =
        "The fillet between the web and the bottom flange."

    Public Const BottomFlangeSlope_of_IfcAsymmetricIShapeProfileDef As String =
        "Slope of the upper faces of the bottom flange."

    Public Const BottomFlangeThickness_of_IfcAsymmetricIShapeProfileDef As String =
        "Flange thickness of the bottom flange."

    Public Const BottomFlangeWidth_of_IfcAsymmetricIShapeProfileDef As String =
        "Extent of the bottom flange, defined parallel to the x axis of the position coordinate system."

    ''' <summary>
    ''' BottomRadius of IfcRightCircularCone pairs with Height_of_IfcRightCircularCone under H. The
    ''' cone, cylinder, sphere and block dimensions are all split by attribute letter in the same
    ''' way.
    ''' </summary>
    Public Const BottomRadius_of_IfcRightCircularCone As String = "The radius of the cone at the base."
    ''' <summary>
    ''' BottomXDim of IfcTrapeziumProfileDef goes with TopXDim, TopXOffset and YDim of the same
    ''' entity near the end. Together these four entries describe the trapezium profile's
    ''' dimensions.
    ''' </summary>
    Public Const BottomXDim_of_IfcTrapeziumProfileDef As String =
        "The extent of the bottom line measured along the implicit x-axis."

    ''' <summary>
    ''' Bound, Boundaries, BoundedBy and Bounds are separate attribute names that sort in that order
    ''' under case-insensitive comparison. They are not spellings of one attribute, so each must be
    ''' looked up by its exact name.
    ''' </summary>
    Public Const Bound_of_IfcFaceBound As String =
        "The loop which will be used as a face boundary."

    Public Const Boundaries_of_IfcCurveBoundedSurface As String = "The outer boundary of the surface."

    ''' <summary>
    ''' BoundedBy is listed for IfcExternalSpatialElement and IfcSpace with texts that differ only
    ''' in the noun used for the bounded object. The words "spacial" and "space" appear as written
    ''' in the literals.
    ''' </summary>
    Public Const BoundedBy_of_IfcExternalSpatialElement As String =
        "Reference to a set of IfcRelSpaceBoundary's that defines the physical or virtual delimitation of that external spacial element against physical or virtual boundaries."

    Public Const BoundedBy_of_IfcSpace As String =
        "Reference to a set of IfcRelSpaceBoundary's that defines the physical or virtual delimitation of that space against physical or virtual boundaries."

    Public Const Bounds_of_IfcFace As String = "Boundaries of the face."
    Public Const BoxAlignment_of_IfcTextLiteralWithExtent As String = "The alignment of the text literal relative to its position."
    Public Const BuildingAddress_of_IfcBuilding As String = "Address given to the building for postal purposes."

    ''' <summary>
    ''' CardinalEndPoint of the tapering usage is listed before CardinalPoint of the plain usage
    ''' because "CardinalE" sorts before "CardinalP". The two describe the second and first section
    ''' profile respectively, even though the list order is the reverse.
    ''' </summary>
    Public Const CardinalEndPoint_of_IfcMaterialProfileSetUsageTapering As String =
        "Index reference to a significant point in the second section profile."

    Public Const CardinalPoint_of_IfcMaterialProfileSetUsage As String =
        "Index reference to a significant point in the section profile."

    ''' <summary>
    ''' CasingDepth and CasingThickness open the IfcDoorLiningProperties attributes. The rest
    ''' (LiningDepth, LiningOffset, LiningThickness, LiningToPanelOffsetX and Y, ShapeAspectStyle,
    ''' ThresholdDepth, ThresholdOffset, ThresholdThickness, TransomOffset, TransomThickness) are
    ''' spread under later letters.
    ''' </summary>
    Public Const CasingDepth_of_IfcDoorLiningProperties As String =
        "Depth of the casing (dimension in plane perpendicular to door leaf)."

    Public Const CasingThickness_of_IfcDoorLiningProperties As String =
        "Thickness of the casing (dimension in plane of the door leaf)."

    ''' <summary>
    ''' Category has five entities, and IfcAppliedValue comes first. The other four, the IfcMaterial
    ''' family, differ in the noun and in how much example text follows "e.g.". Each is a separate
    ''' literal with no shared fragment.
    ''' </summary>
    Public Const Category_of_IfcAppliedValue As String = "Specification of the type of cost used."

    Public Const Category_of_IfcMaterial As String =
        "Definition of the category (group or type) of material, in more general terms than given by attribute Name."

    Public Const Category_of_IfcMaterialConstituent As String =
        "Category of the material constituent, e.g. the role it has in the constituent set it belongs to."

    Public Const Category_of_IfcMaterialLayer As String =
        "Category of the material layer, e.g. the role it has in the layer set it belongs to (such as 'load bearing', 'thermal insulation' etc."

    Public Const Category_of_IfcMaterialProfile As String =
        "Category of the material profile, e.g. the role it has in the profile set it belongs to."

    ''' <summary>
    ''' CfsFaces is written with a lower-case "fs" after the capital C. VB identifiers ignore case,
    ''' so a member named CFSFaces_of_IfcConnectedFaceSet could not be declared alongside this one.
    ''' </summary>
    Public Const CfsFaces_of_IfcConnectedFaceSet As String = "The set of faces arcwise connected along common edges or vertices."
    Public Const ChangeAction_of_IfcOwnerHistory As String = "Enumeration that defines the actions associated with changes made to the object."

    Public Const ClassificationForObjects_of_IfcClassification As String =
        "The classification with which objects are associated."

    Public Const ClassificationRefForObjects_of_IfcClassificationReference As String =
        "The classification reference with which objects are associated."

    Public Const ClassifiedMaterial_of_IfcMaterialClassificationRelationship As String = "Material being classified."

    ''' <summary>
    ''' Closed of IfcTessellatedFaceSet sorts before ClosedCurve because the shorter name compares
    ''' lower. Coordinates, HasColours, HasTextures and Normals of the same entity are under C, H
    ''' and N.
    ''' </summary>
    Public Const Closed_of_IfcTessellatedFaceSet As String =
        "Indication whether the IfcTessellatedFaceSet is a closed shell or not."

    ''' <summary>
    ''' ClosedCurve of IfcBSplineCurve and ClosedCurve of IfcCompositeCurve give different grounds
    ''' for the flag. One says it is for information only; the other says it is derived from the
    ''' last segment's transition code. Only the text carries that difference, and nothing here
    ''' derives or checks the value.
    ''' </summary>
    Public Const ClosedCurve_of_IfcBSplineCurve As String =
        "Indication of whether the curve is closed; it is for information only."

    Public Const ClosedCurve_of_IfcCompositeCurve As String =
        "Indication whether the curve is closed or not; this is derived from the transition code of the last segment."

    ''' <summary>
    ''' Coefficient of IfcStructuralLoadGroup has the shortest text among the load-group entries.
    ''' ActionSource, ActionType, LoadGroupFor, PredefinedType, Purpose and SourceOfResultGroup for
    ''' the same entity are found under other letters.
    ''' </summary>
    Public Const Coefficient_of_IfcStructuralLoadGroup As String = "Load factor."

    Public Const Colour_of_IfcTextStyleForDefinedFont As String =
        "This property describes the text color of an element (often referred to as the foreground color)."

    Public Const ColourAppearance_of_IfcLightSourceGoniometric As String =
        "Artificial light sources are classified in terms of their color appearance."

    ''' <summary>
    ''' ColourComponents of IfcPixelTexture goes with Height, Pixel and Width of the same entity.
    ''' Height is under H, Pixel under P and Width near the end, where the V/W ordering places it
    ''' between VertexGeometry and VisibleSegmentLength.
    ''' </summary>
    Public Const ColourComponents_of_IfcPixelTexture As String =
        "Indication whether the pixel values contain a 1, 2, 3, or 4 colour component."

    ''' <summary>
    ''' ColourIndex, Colours, MappedTo and Opacity all describe IfcIndexedColourMap, and
    ''' HasColours_of_IfcTessellatedFaceSet describes the link from the face set. The descriptions
    ''' speak of indices into lists, but they only state the meaning; this class does not handle any
    ''' indexing.
    ''' </summary>
    Public Const ColourIndex_of_IfcIndexedColourMap As String =
        "Index into the IfcColourRgbList for each face of the IfcTriangulatedFaceSet."

    Public Const ColourList_of_IfcColourRgbList As String = "List of colours defined by the red, green, blue components."

    Public Const Colours_of_IfcIndexedColourMap As String =
        "Indexable list of lists of quadruples, representing RGB colours."

    ''' <summary>
    ''' A long literal like this colour-temperature sentence is still one constant. Const strings in
    ''' VB have no length limit that matters at this size, so keeping the full sentence does not
    ''' require splitting it into several members.
    ''' </summary>
    Public Const ColourTemperature_of_IfcLightSourceGoniometric As String =
        "The color temperature of any source of radiation is defined as the temperature (in Kelvin) of a black-body or Planckian radiator whose radiation has the same chromaticity as the source of radiation."

    Public Const Columns_of_IfcTable As String = "The column information associated with this table."
    ''' <summary>
    ''' Completion is described for IfcResourceTime as a percent and for IfcTaskTime as a "ratio or
    ''' percentage". The constants do not fix the unit in any way. Code that parses such values has
    ''' to rely on the attribute's data type, not on these sentences.
    ''' </summary>
    Public Const Completion_of_IfcResourceTime As String = "Indicates the percent completion of this resource."
    Public Const Completion_of_IfcTaskTime As String =
        "The extent of completion expressed as a ratio or percentage."

    ''' <summary>
    ''' Components of IfcAppliedValue is described as the values from which AppliedValue is
    ''' calculated. AppliedValue and ArithmeticOperator for the same entity are under A. The
    ''' calculation itself is not part of this table.
    ''' </summary>
    Public Const Components_of_IfcAppliedValue As String =
        "Optional component values from which AppliedValue is calculated."

    Public Const CompositeProfile_of_IfcMaterialProfileSet As String =
        "Reference to the composite profile definition for which this material profile set associates material to each of its individual profiles."

    Public Const CompositionType_of_IfcSpatialStructureElement As String =
        "Denotes, whether the predefined spatial structure element represents itself, or an aggregate (complex) or a part (part)."

    ''' <summary>
    ''' CompressionFailureX, Y and Z of IfcFailureConnectionCondition have mirrored TensionFailureX,
    ''' Y and Z entries under T. The six entries share one sentence pattern, differing only in force
    ''' kind and axis letter.
    ''' </summary>
    Public Const CompressionFailureX_of_IfcFailureConnectionCondition As String =
        "Compression force in x-direction leading to failure of the connection."

    Public Const CompressionFailureY_of_IfcFailureConnectionCondition As String =
        "Compression force in y-direction leading to failure of the connection."

    Public Const CompressionFailureZ_of_IfcFailureConnectionCondition As String =
        "Compression force in z-direction leading to failure of the connection."

    ''' <summary>
    ''' ConcentrationExponent carries a quoted-definition prefix from a different source than the
    ''' VRML-based light entries. It is also one of the longest single literals in the class,
    ''' written as one continued line after the equals sign.
    ''' </summary>
    Public Const ConcentrationExponent_of_IfcLightSourceSpot As String =
        "Definition from ISO/CD 10303-46:1992: This real is the exponent on the cosine of the angle between the line that starts at the position of the spot light source and is in the direction of the orientation of the spot light source and a line that starts at the position of the spot light source and goes through a point on the surface being shaded."

    Public Const Condition_of_IfcAppliedValue As String = "The condition under which a cost value applies."

    Public Const ConditionCoordinateSystem_of_IfcRelConnectsStructuralMember As String =
        "Defines a coordinate system used for the description of the connection properties in ConnectionCondition relative to the local coordinate system of RelatingStructuralMember."

    ''' <summary>
    ''' The backslash in "SELF\IfcStructuralConnection" is an ordinary character in a VB string
    ''' literal. VB string literals have no backslash escapes, so the stored value contains exactly
    ''' that backslash followed by the entity name.
    ''' </summary>
    Public Const ConditionCoordinateSystem_of_IfcStructuralPointConnection As String =
        "Defines a coordinate system used for the description of the support condition properties in SELF\IfcStructuralConnection."

    ''' <summary>
    ''' Confidentiality opens a long run of IfcDocumentInformation attributes spread through the
    ''' list: CreationTime, Description, DocumentOwner, Editors, ElectronicFormat, Identification,
    ''' IntendedUse, LastRevisionTime, Location, Name, Purpose, Revision, Scope, Status, ValidFrom
    ''' and ValidUntil.
    ''' </summary>
    Public Const Confidentiality_of_IfcDocumentInformation As String =
        "The level of confidentiality of the document."

    Public Const ConnectedBy_of_IfcStructuralMember As String =
        "Inverse relationship to all structural connections (i.e. to supports or connecting elements) which are defined for this structural member."

    ''' <summary>
    ''' ConnectedFrom and ConnectedTo each have an IfcElement and an IfcPort entry. The two
    ''' IfcElement texts are identical, while the port texts differ. Identical wording does not make
    ''' the constants interchangeable at compile time, since callers bind to one specific
    ''' identifier.
    ''' </summary>
    Public Const ConnectedFrom_of_IfcElement As String = "Reference to the element connection relationship."
    Public Const ConnectedFrom_of_IfcPort As String = "Reference to a port that is connected by the objectified relationship."
    Public Const ConnectedTo_of_IfcElement As String = "Reference to the element connection relationship."
    Public Const ConnectedTo_of_IfcPort As String = "Reference to the port connection relationship."
    Public Const ConnectionConstraint_of_IfcRelConnectsWithEccentricity As String =
        "The connection constraint explicitly states the eccentricity between a structural member and a structural connection by means of two topological objects (vertex and vertex, or edge and edge, or face and face)."

    ''' <summary>
    ''' ConnectionGeometry of IfcRelConnectsElements and InterferenceGeometry of
    ''' IfcRelInterferesElements use the same long sentence shape about the RelatingElement and
    ''' RelatedElement coordinate systems. They are separate literals, so a correction to one does
    ''' not reach the other.
    ''' </summary>
    Public Const ConnectionGeometry_of_IfcRelConnectsElements As String =
        "The geometric shape representation of the connection geometry that is provided in the object coordinate system of the RelatingElement (mandatory) and in the object coordinate system of the RelatedElement (optionally)."

    Public Const ConnectionGeometry_of_IfcRelSpaceBoundary As String = "Physical representation of the space boundary."
    Public Const ConnectionType_of_IfcRelConnectsWithRealizingElements As String =
        "The type of the connection given for informal purposes, it may include labels, like 'joint', 'rigid joint', 'flexible joint', etc."

    Public Const ConnectsStructuralMembers_of_IfcStructuralConnection As String =
        "References to the IfcRelConnectsStructuralMembers relationship by which structural members can be associated to structural connections."

    ''' <summary>
    ''' ConstantAttenuation, DistanceAttenuation and QuadricAttenuation of IfcLightSourcePositional
    ''' form one set. Only the first two keep the quoted-definition prefix, so a consumer that
    ''' strips such prefixes should not assume every member of the set has one.
    ''' </summary>
    Public Const ConstantAttenuation_of_IfcLightSourcePositional As String =
        "Definition from ISO/CD 10303-46:1992: This real indicates the value of the attenuation in the lighting equation that is constant."

    Public Const ConstraintGrade_of_IfcConstraint As String = "Enumeration that qualifies the type of constraint."

    Public Const ConstraintSource_of_IfcConstraint As String =
        "Any source material, such as a code or standard, from which the constraint originated."

    ''' <summary>
    ''' ConstructionType is described for IfcDoorStyle and IfcWindowStyle with parallel texts. The
    ''' IfcPile entry between them holds only the marker "Deprecated.".
    ''' </summary>
    Public Const ConstructionType_of_IfcDoorStyle As String =
        "Type defining the basic construction and material type of the door."

    Public Const ConstructionType_of_IfcPile As String = "Deprecated."

    Public Const ConstructionType_of_IfcWindowStyle As String =
        "Type defining the basic construction and material type of the window."

    Public Const ContainedIn_of_IfcPort As String = "Reference to the element to port connection relationship."
    ''' <summary>
    ''' ContainedInStructure has three entities. Annotation and Grid use "Relationship to a spatial
    ''' structure element", while Element opens with "Containment relationship". The differences are
    ''' in the text only.
    ''' </summary>
    Public Const ContainedInStructure_of_IfcAnnotation As String =
        "Relationship to a spatial structure element, to which the associate is primarily associated."

    Public Const ContainedInStructure_of_IfcElement As String =
        "Containment relationship to the spatial structure element, to which the element is primarily associated."

    Public Const ContainedInStructure_of_IfcGrid As String =
        "Relationship to a spatial structure element, to which the grid is primarily associated."

    Public Const ContainsElements_of_IfcSpatialElement As String =
        "Set of spatial containment relationships, that holds those elements, which are contained within this element of the project spatial structure."

    ''' <summary>
    ''' ContextIdentifier and ContextType of IfcRepresentationContext sit on either side of
    ''' ContextOfItems of IfcRepresentation, because "ContextO" sorts between "ContextI" and
    ''' "ContextT". Entries for the same entity are therefore not always adjacent even within one
    ''' prefix.
    ''' </summary>
    Public Const ContextIdentifier_of_IfcRepresentationContext As String =
        "The optional identifier of the representation context as used within a project."

    Public Const ContextOfItems_of_IfcRepresentation As String =
        "Definition of the representation context for which the different subtypes of representation are valid."

    Public Const ContextType_of_IfcRepresentationContext As String =
        "The description of the type of a representation context."

    ''' <summary>
    ''' ControlPoints and ControlPointsList each have an IfcBSplineCurve and an IfcBSplineSurface
    ''' entry. The four entries are ordered by attribute first, then entity. That is why the curve
    ''' and surface entries alternate instead of staying grouped by entity.
    ''' </summary>
    Public Const ControlPoints_of_IfcBSplineCurve As String =
        "The array of control points used to define the geometry of the curve."

    Public Const ControlPoints_of_IfcBSplineSurface As String =
        "Array (two-dimensional) of control points defining surface geometry."

    Public Const ControlPointsList_of_IfcBSplineCurve As String = "The list of control points for the curve."
    Public Const ControlPointsList_of_IfcBSplineSurface As String = "This is a list of lists of control points."
    Public Const Controls_of_IfcControl As String =
        "Reference to the relationship that associates the control to the object(s) being controlled."

    ''' <summary>
    ''' ConversionFactor of IfcConversionBasedUnit and ConversionOffset of
    ''' IfcConversionBasedUnitWithOffset describe two steps of one unit conversion: a factor, then
    ''' an offset added afterwards. As a worked case of that order, a factor of 1 and an offset of
    ''' 273.15 turn a value of 20 into 293.15. Nothing here performs the conversion.
    ''' </summary>
    Public Const ConversionFactor_of_IfcConversionBasedUnit As String =
        "The physical quantity from which the converted unit is derived."

    Public Const ConversionOffset_of_IfcConversionBasedUnitWithOffset As String =
        "A positive or negative offset to add after the inherited ConversionFactor was applied."

    ''' <summary>
    ''' Coordinates is listed for three entities with different meanings: the point components, the
    ''' face-set point list and the S and T texture parameters. A single attribute name therefore
    ''' does not imply a single meaning across entities.
    ''' </summary>
    Public Const Coordinates_of_IfcCartesianPoint As String =
        "The first, second, and third coordinate of the point location."

    Public Const Coordinates_of_IfcTessellatedFaceSet As String =
        "An ordered list of Cartesian points used by the coordinate index defined at the subtypes of IfcTessellatedFaceSet."

    Public Const Coordinates_of_IfcTextureVertex As String =
        "The first Coordinate[1] is the S, the second Coordinate[2] is the T parameter value."

    ''' <summary>
    ''' CoordinateSpaceDimension has a context entry and a sub-context entry. The same pairing
    ''' recurs for Precision, TrueNorth and WorldCoordinateSystem further down. In each pair the
    ''' general context constant carries the description.
    ''' </summary>
    Public Const CoordinateSpaceDimension_of_IfcGeometricRepresentationContext As String =
        "The integer dimension count of the coordinate space modeled in a geometric representation context."

    Public Const CoordinateSpaceDimension_of_IfcGeometricRepresentationSubContext As String = ""
    ''' <summary>
    ''' CoordIndex sorts after the Coordinate* names because case-insensitive comparison puts
    ''' "coordindex" after "coordinatespacedimension" ("a" before "i" at the sixth letter).
    ''' NormalIndex of the same entity follows the same index-list sentence pattern and sits under
    ''' N.
    ''' </summary>
    Public Const CoordIndex_of_IfcTriangulatedFaceSet As String =
        "Two-dimensional list, where the first dimension represents the triangles (from 1 to N) and the second dimension the indices to three points defining the vertices (from 1 to 3)."

    ''' <summary>
    ''' CoordList for the 2D and 3D point lists differ only in "two coordinates" versus "three
    ''' coordinates". Dim_of_IfcCartesianPointList, under D, states that the dimensionality is 2 or
    ''' 3 depending on the subtype.
    ''' </summary>
    Public Const CoordList_of_IfcCartesianPointList2D As String =
        "Two-dimensional list of Cartesian points provided by two coordinates."

    Public Const CoordList_of_IfcCartesianPointList3D As String =
        "Two-dimensional list of Cartesian points provided by three coordinates."

    ''' <summary>
    ''' Corner, XDim, YDim, ZDim and Dim of IfcBoundingBox describe one box. Corner is under C, Dim
    ''' under D, and the three extents are together at the very end of the list, because X, Y and Z
    ''' sort last.
    ''' </summary>
    Public Const Corner_of_IfcBoundingBox As String =
        "Location of the bottom left corner (having the minimum values)."

    ''' <summary>
    ''' CorrespondingBoundary and Corresponds of IfcRelSpaceBoundary2ndLevel hold the same sentence
    ''' word for word. They remain two constants, so a correction has to be made in both places.
    ''' </summary>
    Public Const CorrespondingBoundary_of_IfcRelSpaceBoundary2ndLevel As String =
        "Reference to the other space boundary of the pair of two space boundaries on either side of a space separating thermal boundary element."

    Public Const Corresponds_of_IfcRelSpaceBoundary2ndLevel As String =
        "Reference to the other space boundary of the pair of two space boundaries on either side of a space separating thermal boundary element."

    ''' <summary>
    ''' CostQuantities and CostValues of IfcCostItem describe a calculation: the summed quantities
    ''' multiply the cost total when given. As a worked case of that rule, values totalling 50 with
    ''' quantities 2 and 3 would give (50) × (2 + 3) = 250. These constants only state the rule.
    ''' </summary>
    Public Const CostQuantities_of_IfcCostItem As String =
        "Component quantities of the same type for which the total quantity for the cost item is calculated as the sum."

    Public Const CostValues_of_IfcCostItem As String =
        "Component costs for which the total cost for the cost item is calculated, and then multiplied by the total CostQuantities if provided."

    Public Const Country_of_IfcPostalAddress As String = "The name of a country."
    Public Const CountValue_of_IfcQuantityCount As String = "Count measure value of this quantity."

    Public Const CoversElements_of_IfcCovering As String =
        "Reference to the objectified relationship that handles the relationship of the covering to the covered element."

    Public Const CoversSpaces_of_IfcCovering As String =
        "Reference to the objectified relationship that handles the relationship of the covering to the covered space."

    Public Const CreatingActor_of_IfcConstraint As String = "Person and/or organization that has created the constraint."

    ''' <summary>
    ''' CreationDate of IfcOwnerHistory and LastModifiedDate of the same entity use a matching UTC
    ''' wording. Both are long literals continued onto the next line after the equals sign, which is
    ''' how most multi-clause descriptions here are written.
    ''' </summary>
    Public Const CreationDate_of_IfcOwnerHistory As String =
        "The date and time expressed in UTC (Universal Time Coordinated, formerly Greenwich Mean Time or GMT) when first created by the original OwningApplication."

    Public Const CreationDate_of_IfcWorkControl As String = "The date that the plan is created."
    Public Const CreationTime_of_IfcConstraint As String = "Time when information specifying the constraint instance was created."
    Public Const CreationTime_of_IfcDocumentInformation As String = "Date and time stamp when the document was originally created."
    Public Const Creators_of_IfcWorkControl As String = "The authors of the work plan."

    ''' <summary>
    ''' CrossSectionArea appears for four entities, with the Tendon and TendonType pair worded
    ''' differently from the ReinforcingBar pair. NominalDiameter follows the same four-entity
    ''' pattern under N, where the IfcReinforcingBar entry holds only "Deprecated.".
    ''' </summary>
    Public Const CrossSectionArea_of_IfcReinforcingBar As String =
        "The effective cross-section area of the reinforcing bar or group of bars."

    Public Const CrossSectionArea_of_IfcReinforcingBarType As String =
        "The effective cross-section area of the reinforcing bar."

    Public Const CrossSectionArea_of_IfcTendon As String = "The effective cross-section area of the tendon."
    Public Const CrossSectionArea_of_IfcTendonType As String =
        "The effective cross-section area of the prestressed part of the tendon."

    Public Const CrossSectionPositions_of_IfcSectionedSpine As String =
        "Position coordinate systems for the cross sections that form the sectioned spine."

    Public Const CrossSectionReinforcementDefinitions_of_IfcSectionReinforcementProperties As String =
        "The set of reinforcment properties attached to a section reinforcement properties definition."

    ''' <summary>
    ''' CrossSections, CrossSectionPositions and SpineCurve describe IfcSectionedSpine.
    ''' CrossSectionPositions sorts before CrossSections because "crosssectionp" comes before
    ''' "crosssections". The S entry, SpineCurve, is under S, and Dim_of_IfcSectionedSpine is under
    ''' D.
    ''' </summary>
    Public Const CrossSections_of_IfcSectionedSpine As String =
        "A list of at least two cross sections, each defined within the xy plane of the position coordinate system of the cross section."

    Public Const Currency_of_IfcMonetaryUnit As String = "Code or name of the currency."
    Public Const CurrentValue_of_IfcAsset As String = "The current cost value of the asset."
    Public Const CurrentValue_of_IfcInventory As String = "An estimate of the current cost value of the inventory."
    Public Const Curve_of_IfcArbitraryOpenProfileDef As String = "Open bounded curve defining the profile."
    ''' <summary>
    ''' CurveColour, CurveFont, CurveWidth and ModelOrDraughting describe IfcCurveStyle. CurveFont
    ''' also has an entry for IfcCurveStyleFontAndScaling, which sits directly after the
    ''' IfcCurveStyle one. This is because the entity names are compared after the attribute names
    ''' already match.
    ''' </summary>
    Public Const CurveColour_of_IfcCurveStyle As String = "The colour of the visible part of the curve."

    Public Const CurveFont_of_IfcCurveStyle As String =
        "A curve style font which is used to present a curve."

    Public Const CurveFont_of_IfcCurveStyleFontAndScaling As String = "The curve font to be scaled."
    Public Const CurveFontScaling_of_IfcCurveStyleFontAndScaling As String = "The scale factor."

    Public Const CurveForm_of_IfcBSplineCurve As String =
        "Used to identify particular types of curve; it is for information only."

    Public Const CurveInterpolation_of_IfcPropertyTableValue As String =
        "Interpolation of the curve between two defining and defined values that are provided."

    ''' <summary>
    ''' CurveOnRelatedElement sorts before CurveOnRelatingElement, since "Related" compares lower
    ''' than "Relating". The same Related-before-Relating order holds for PointOn*, SurfaceOn* and
    ''' VolumeOn*, and for the Related* and Relating* runs under R.
    ''' </summary>
    Public Const CurveOnRelatedElement_of_IfcConnectionCurveGeometry As String =
        "The bounded curve at which the connected objects are aligned at the related element, given in the LCS of the related element."

    Public Const CurveOnRelatingElement_of_IfcConnectionCurveGeometry As String =
        "The bounded curve at which the connected objects are aligned at the relating element, given in the LCS of the relating element."

    Public Const CurveWidth_of_IfcCurveStyle As String =
        "A positive length measure in units of the presentation area for the width of a presented curve."

    ''' <summary>
    ''' DataOrigin has a scheduling-time and a time-series entry. UserDefinedDataOrigin, under U,
    ''' has the matching pair and says it applies when DataOrigin is USERDEFINED. The pairing is
    ''' stated only in the text.
    ''' </summary>
    Public Const DataOrigin_of_IfcSchedulingTime As String = "Specifies the origin of the scheduling time entity."
    Public Const DataOrigin_of_IfcTimeSeries As String = "The origin of a time series data."
    Public Const DataValue_of_IfcMetric As String = "The value to be compared on associated objects."
    Public Const DayComponent_of_IfcRecurrencePattern As String = "The position of the specified day in a month."

    ''' <summary>
    ''' Declares of IfcContext and of IfcObject describe different relationships despite sharing the
    ''' name. IsDeclaredBy_of_IfcObject, under I, is the counterpart of the object entry.
    ''' </summary>
    Public Const Declares_of_IfcContext As String =
        "Reference to the IfcRelDeclares relationship that assigns the uppermost entities of includes hierarchies to this context instance."

    Public Const Declares_of_IfcObject As String =
        "Link to the relationship object pointing to the reflected object(s) that receives the object definitions."

    ''' <summary>
    ''' Decomposes and IsDecomposedBy of IfcObjectDefinition have identical texts. Nests and
    ''' IsNestedBy do the same for nesting. In each pair, the two constants are kept separate even
    ''' though their values match.
    ''' </summary>
    Public Const Decomposes_of_IfcObjectDefinition As String =
        "References to the decomposition relationship being an aggregation."

    ''' <summary>
    ''' DefinedUnit, DefinedValues, DefiningUnit, DefiningValues, CurveInterpolation and Expression
    ''' describe IfcPropertyTableValue. The two unit texts share a long fallback clause that differs
    ''' only in "defined" versus "defining", so edits to one are usually needed in the other.
    ''' </summary>
    Public Const DefinedUnit_of_IfcPropertyTableValue As String =
        "Unit for the defined values, if not given, the default value for the measure type (given by the TYPE of the defined values) is used as defined by the global unit assignment at IfcProject."

    Public Const DefinedValues_of_IfcPropertyTableValue As String =
        "Defined values which are applicable for the scope as defined by the defining values."

    Public Const Defines_of_IfcPropertySetTemplate As String =
        "Relation to the property sets, via the objectified relationship IfcRelDefinesByTemplate, that, if given, utilize the definition template."

    Public Const DefinesOccurrence_of_IfcPropertySetDefinition As String =
        "Reference to the relation to one or many object occurrences that are characterized by the property set definition."

    Public Const DefinesType_of_IfcPropertySetDefinition As String =
        "The type object to which the property set is assigned."

    Public Const DefiningUnit_of_IfcPropertyTableValue As String =
        "Unit for the defining values, if not given, the default value for the measure type (given by the TYPE of the defining values) is used as defined by the global unit assignment at IfcProject."

    Public Const DefiningValues_of_IfcPropertyTableValue As String =
        "List of defining values, which determine the defined values."

    Public Const DefinitionType_of_IfcReinforcementDefinitionProperties As String =
        "Descriptive type name applied to reinforcement definition properties."

    ''' <summary>
    ''' Degree of IfcBSplineCurve pairs with UDegree and VDegree of IfcBSplineSurface, which sit
    ''' under U and under the V/W block. The V/W block near the end orders names starting with V or
    ''' W together as if the two letters were one.
    ''' </summary>
    Public Const Degree_of_IfcBSplineCurve As String = "The algebraic degree of the basis functions."
    ''' <summary>
    ''' DeltaTConstant, DeltaTY and DeltaTZ of IfcStructuralLoadTemperature are the only
    ''' temperature-load entries. DeltaTY and DeltaTZ share one sentence that differs only in the
    ''' axis letter.
    ''' </summary>
    Public Const DeltaTConstant_of_IfcStructuralLoadTemperature As String =
        "Temperature change which affects the complete section of the structural member, or the uniform portion of a non-uniform temperature change."

    Public Const DeltaTY_of_IfcStructuralLoadTemperature As String =
        "Non-uniform temperature change, specified as the difference of the temperature change at the outer fibre of the positive y direction minus the temperature change at the outer fibre of the negative y direction of the analysis member."

    Public Const DeltaTZ_of_IfcStructuralLoadTemperature As String =
        "Non-uniform temperature change, specified as the difference of the temperature change at the outer fibre of the positive z direction minus the temperature change at the outer fibre of the negative z direction of the analysis member."

    ''' <summary>
    ''' DependantProperty and DependingProperty of IfcPropertyDependencyRelationship are spelled
    ''' differently at their fifth letter and so sort in that order. PropertyDependsOn and
    ''' PropertyForDependance of IfcProperty, under P, describe the reverse links.
    ''' </summary>
    Public Const DependantProperty_of_IfcPropertyDependencyRelationship As String = "The dependant property."
    Public Const DependingProperty_of_IfcPropertyDependencyRelationship As String =
        "The property on which the relationship depends."

    Public Const DepreciatedValue_of_IfcAsset As String =
        "The current value of an asset within the accounting rules and procedures of an organization."

    ''' <summary>
    ''' The profile dimension entries end with a symbol in parentheses, such as "(= h)" for depth.
    ''' The symbol is consistent across profile types: h for depth, b for width, r1 for fillet
    ''' radius, r2 for edge radius, tg for flange thickness and ts for wall or web thickness. Keep
    ''' that consistency when adding a profile entry.
    ''' </summary>
    Public Const Depth_of_IfcCShapeProfileDef As String = "Profile depth, see illustration above (= h)."

    Public Const Depth_of_IfcExtrudedAreaSolid As String =
        "The distance the surface is to be swept along the ExtrudedDirection."

    Public Const Depth_of_IfcLShapeProfileDef As String = "Leg length, see illustration above (= h)."

    Public Const Depth_of_IfcSurfaceOfLinearExtrusion As String =
        "The depth of the extrusion, it determines the parameterization."

    Public Const Depth_of_IfcTShapeProfileDef As String = "Web lengths, see illustration above (= h)."
    Public Const Depth_of_IfcUShapeProfileDef As String = "Web lengths, see illustration above (= h)."
    Public Const Depth_of_IfcZShapeProfileDef As String = "Web length, see illustration above (= h)."
    ''' <summary>
    ''' Description has more entities than any other attribute except Name and PredefinedType,
    ''' listed in alphabetical order of entity from IfcActorRole to IfcTimeSeries. A new entity's
    ''' Description belongs at its alphabetical place in this run. A second declaration of an
    ''' existing name, in this part or in any other Partial part, stops the build.
    ''' </summary>
    Public Const Description_of_IfcActorRole As String =
        "A textual description relating the nature of the role played by an actor."

    Public Const Description_of_IfcAddress As String = "Text that relates the nature of the address."

    Public Const Description_of_IfcAppliedValue As String =
        "The description that may apply additional information about a cost value."

    Public Const Description_of_IfcApproval As String = "A general textual description of a design, work task, plan, etc."
    Public Const Description_of_IfcClassification As String =
        "Additional description provided for the classification."

    Public Const Description_of_IfcClassificationReference As String =
        "Description of the classification reference for informational purposes."

    Public Const Description_of_IfcConstraint As String =
        "A human-readable description that may apply additional information about a constraint."

    Public Const Description_of_IfcCoordinateReferenceSystem As String =
        "Informal description of this coordinate reference system."

    Public Const Description_of_IfcDocumentInformation As String = "Description of document and its content."
    Public Const Description_of_IfcDocumentReference As String =
        "Description of the document reference for informational purposes."

    Public Const Description_of_IfcExtendedProperties As String = "Description for the set of properties."
    Public Const Description_of_IfcLibraryInformation As String =
        "Additional description provided for the library revision information."

    Public Const Description_of_IfcLibraryReference As String = "Additional description provided for the library reference."
    ''' <summary>
    ''' Description and Name of IfcMaterial, IfcMaterialLayer and the other material types refer to
    ''' each other in their texts: the Description entries mention "attributes Name or Category".
    ''' Those cross-references are plain words, so renaming a constant does not update them.
    ''' </summary>
    Public Const Description_of_IfcMaterial As String =
        "Definition of the material in more descriptive terms than given by attributes Name or Category."

    Public Const Description_of_IfcMaterialConstituent As String =
        "Definition of the material constituent in descriptive terms."

    Public Const Description_of_IfcMaterialConstituentSet As String =
        "Definition of the material constituent set in descriptive terms."

    Public Const Description_of_IfcMaterialLayer As String =
        "Definition of the material layer in more descriptive terms than given by attributes Name or Category."

    Public Const Description_of_IfcMaterialLayerSet As String =
        "Definition of the IfcMaterialLayerSet in descriptive terms."

    Public Const Description_of_IfcMaterialProfile As String =
        "Definition of the material profile in descriptive terms."

    Public Const Description_of_IfcMaterialProfileSet As String =
        "Definition of the material profile set in descriptive terms."

    Public Const Description_of_IfcOrganization As String = "Text that relates the nature of the organization."
    Public Const Description_of_IfcPhysicalQuantity As String =
        "Further explanation that might be given to the quantity."

    Public Const Description_of_IfcPresentationLayerAssignment As String = "Additional description of the layer."

    Public Const Description_of_IfcProductRepresentation As String =
        "The word or group of words that characterize the product representation."

    Public Const Description_of_IfcProperty As String = "Informative text to explain the property."
    Public Const Description_of_IfcResourceLevelRelationship As String =
        "A description that may apply additional information about the relationship."

    ''' <summary>
    ''' Description_of_IfcRoot and Name_of_IfcRoot are the root-level texts, while GlobalId and
    ''' OwnerHistory of IfcRoot are under G and O. Entities that inherit these attributes do not get
    ''' their own copies here unless listed.
    ''' </summary>
    Public Const Description_of_IfcRoot As String = "Optional description, provided for exchanging informative comments."
    Public Const Description_of_IfcShapeAspect As String =
        "The word or group of words that characterize the shape aspect."

    Public Const Description_of_IfcTableColumn As String =
        "The Description provides human-readable text describing the table column."

    Public Const Description_of_IfcTimeSeries As String =
        "A text description of the data that the series represents."

    Public Const DestabilizingLoad_of_IfcStructuralAction As String =
        "Indicates if this action may cause a stability problem."

    Public Const DiffuseColour_of_IfcSurfaceStyleRendering As String =
        "The diffuse part of the reflectance equation can be given as either a colour or a scalar factor."

    Public Const DiffuseReflectionColour_of_IfcSurfaceStyleLighting As String =
        "The degree of diffusion of the reflected light."

    Public Const DiffuseTransmissionColour_of_IfcSurfaceStyleLighting As String =
        "The degree of diffusion of the transmitted light."

    Public Const DiffuseTransmissionColour_of_IfcSurfaceStyleRendering As String =
        "The diffuse transmission part of the reflectance equation can be given as either a colour or a scalar factor."

    ''' <summary>
    ''' The Dim entries state how a dimensionality is fixed: some say it is always 3, and others
    ''' name where it comes from, such as the coordinate count, the location or the first element.
    ''' Only the sentence is stored; this class neither computes nor checks a dimensionality. Some
    ''' Dim texts end without a full stop, and they are stored exactly as written.
    ''' </summary>
    Public Const Dim_of_IfcBooleanResult As String = "The space dimensionality of this entity."
    Public Const Dim_of_IfcBoundingBox As String = "The space dimensionality of this class, it is always 3."

    ''' <summary>
    ''' The Dim rules chain through other attributes. For a point with coordinates (1, 2, 3), its
    ''' description yields a dimensionality of 3. A placement located at that point then takes 3 by
    ''' its own rule, and a transformation operator whose local origin is that point also takes 3.
    ''' No code here walks that chain.
    ''' </summary>
    Public Const Dim_of_IfcCartesianPoint As String =
        "The space dimensionality of this class, determined by the number of coordinates in the List of Coordinates."

    Public Const Dim_of_IfcCartesianPointList As String =
        "The space dimensionality of this class, either 2 or 3, depending on the sub type."

    Public Const Dim_of_IfcCartesianTransformationOperator As String =
        "The space dimensionality of this class, determined by the space dimensionality of the local origin."

    Public Const Dim_of_IfcCompositeCurveSegment As String =
        "The space dimensionality of this class, defined by the dimensionality of the first ParentCurve."

    Public Const Dim_of_IfcCsgPrimitive3D As String =
        "The space dimensionality of this geometric representation item, it is always 3."

    Public Const Dim_of_IfcCurve As String =
        "The space dimensionality of this abstract class, defined differently for all subtypes, i.e. for IfcLine, IfcConic and IfcBoundedCurve."

    Public Const Dim_of_IfcDirection As String =
        "The space dimensionality of this class, defined by the number of real in the list of DirectionRatios."

    Public Const Dim_of_IfcFaceBasedSurfaceModel As String = "The space dimensionality of this class, it is always 3."
    Public Const Dim_of_IfcGeometricSet As String = "The space dimensionality of this class, it is identical to the first element in the set."
    Public Const Dim_of_IfcHalfSpaceSolid As String = "The space dimensionality of this class, it is always 3"

    Public Const Dim_of_IfcPlacement As String =
        "The space dimensionality of this class, derived from the dimensionality of the location."

    Public Const Dim_of_IfcPointOnCurve As String =
        "The space dimensionality of this class, determined by the space dimensionality of the basis curve."

    Public Const Dim_of_IfcPointOnSurface As String =
        "The space dimensionality of this class, determined by the space dimensionality of the basis surface."

    Public Const Dim_of_IfcSectionedSpine As String = "The dimensionality of the spine curve is always 3."
    Public Const Dim_of_IfcShellBasedSurfaceModel As String = "The space dimensionality of this class, it is always 3."
    Public Const Dim_of_IfcSolidModel As String = "The space dimensionality of this class, it is always 3."
    Public Const Dim_of_IfcSurface As String = "The space dimensionality of IfcSurface."
    Public Const Dim_of_IfcVector As String = "The space dimensionality of this class, it is derived from Orientation"

    ''' <summary>
    ''' Dimensions is described three ways: derived by a function for IfcDerivedUnit, given for
    ''' IfcNamedUnit and derived by another function for IfcSIUnit. The function names appear only
    ''' inside the literals; no such function is declared or called in this class.
    ''' </summary>
    Public Const Dimensions_of_IfcDerivedUnit As String =
        "Dimensional exponents derived using the function IfcDerivedDimensionalExponents using (SELF) as the input value."

    Public Const Dimensions_of_IfcNamedUnit As String =
        "The dimensional exponents of the SI base units by which the named unit is defined."

    Public Const Dimensions_of_IfcSIUnit As String =
        "The dimensional exponents of SI units are derived by function IfcDimensionsForSiUnit."

    ''' <summary>
    ''' Dir and Pnt of IfcLine sit under D and P. Together they place and orient the line, but the
    ''' constants just describe them.
    ''' </summary>
    Public Const Dir_of_IfcLine As String =
        "The direction of the IfcLine, the magnitude and units of Dir affect the parameterization of the line."

    ''' <summary>
    ''' DirectionRatios uses the index convention [1], [2], [3] for X, Y and Z, meaning 1-based. The
    ''' same convention appears in Axis1, Axis2, Axis3 (U[1] to U[3]) and in P (P[1] to P[3]). These
    ''' indices are part of the text, not array indices into anything in this class.
    ''' </summary>
    Public Const DirectionRatios_of_IfcDirection As String =
        "The components in the direction of X axis (DirectionRatios[1]), of Y axis (DirectionRatios[2]), and of Z axis (DirectionRatios[3])"

    Public Const DirectionSense_of_IfcMaterialLayerSetUsage As String =
        "Denotes whether the material layer set is oriented in positive or negative sense along the specified axis (defined by LayerSetDirection)."

    ''' <summary>
    ''' Directrix has three sweep entities that share one sentence. EndParam and StartParam follow
    ''' the same three entities under E and S, so each swept solid has a Directrix, StartParam and
    ''' EndParam described alike.
    ''' </summary>
    Public Const Directrix_of_IfcFixedReferenceSweptAreaSolid As String = "The curve used to define the sweeping operation."
    Public Const Directrix_of_IfcSurfaceCurveSweptAreaSolid As String = "The curve used to define the sweeping operation."
    Public Const Directrix_of_IfcSweptDiskSolid As String = "The curve used to define the sweeping operation."

    Public Const Discrimination_of_IfcPhysicalComplexQuantity As String =
        "Identification of the discrimination by which this physical complex property is distinguished."

    Public Const DispersionFactor_of_IfcSurfaceStyleRefraction As String =
        "The Abbe constant given as a fixed ratio between the refractive indices of the material at different wavelengths."

    ''' <summary>
    ''' DisplacementX, DisplacementY and DisplacementZ are followed much later by
    ''' RotationalDisplacementRX, RY and RZ for the same entity. The translational and rotational
    ''' sets sort apart, under D and under R.
    ''' </summary>
    Public Const DisplacementX_of_IfcStructuralLoadSingleDisplacement As String = "Displacement in x-direction."
    Public Const DisplacementY_of_IfcStructuralLoadSingleDisplacement As String = "Displacement in y-direction."
    Public Const DisplacementZ_of_IfcStructuralLoadSingleDisplacement As String = "Displacement in z-direction."
    ''' <summary>
    ''' Distance of IfcOffsetCurve2D and of IfcOffsetCurve3D hold identical text. BasisCurve and
    ''' SelfIntersect of the same two entities are also paired; their SelfIntersect texts differ
    ''' only in a semicolon versus a comma.
    ''' </summary>
    Public Const Distance_of_IfcOffsetCurve2D As String = "The distance of the offset curve from the basis curve."
    Public Const Distance_of_IfcOffsetCurve3D As String = "The distance of the offset curve from the basis curve."
    Public Const DistanceAttenuation_of_IfcLightSourcePositional As String =
        "Definition from ISO/CD 10303-46:1992: This real indicates the value of the attenuation in the lighting equation that proportional to the distance from the light source."

    Public Const Distortion_of_IfcStructuralLoadSingleDisplacementDistortion As String =
        "The distortion curvature (warping, i.e. a cross-sectional deplanation) given to the displacement load."

    Public Const DistributionData_of_IfcLightIntensityDistribution As String =
        "Light distribution data applied to the light source."

    ''' <summary>
    ''' DocumentInfoForObjects and DocumentRefForObjects, like ClassificationForObjects,
    ''' ClassificationRefForObjects, LibraryInfoForObjects and LibraryRefForObjects, describe the
    ''' object-association side of external references. All share the sentence "... with which
    ''' objects are associated." and differ in the leading noun.
    ''' </summary>
    Public Const DocumentInfoForObjects_of_IfcDocumentInformation As String =
        "The document information with which objects are associated."

    Public Const DocumentOwner_of_IfcDocumentInformation As String =
        "Information about the person and/or organization acknowledged as the 'owner' of this document."

    Public Const DocumentRefForObjects_of_IfcDocumentReference As String =
        "The document reference with which objects are associated."

    Public Const Duration_of_IfcWorkControl As String = "The total duration of the entire work schedule."

    ''' <summary>
    ''' DurationType is listed for IfcLagTime and IfcTaskTime with different texts. The task entry
    ''' names ScheduleDuration, ActualDuration and RemainingTime, all attributes of IfcTaskTime
    ''' described elsewhere in this class.
    ''' </summary>
    Public Const DurationType_of_IfcLagTime As String =
        "The allowed types of task duration that specify the lag time measurement (work time or elapsed time)."

    Public Const DurationType_of_IfcTaskTime As String =
        "Enables to specify the type of duration values for ScheduleDuration, ActualDuration and RemainingTime."

    ''' <summary>
    ''' EarlyDate, LateDate, ScheduleDate and ActualDate of IfcEventTime form one group, and
    ''' EarlyStart, EarlyFinish, LateStart, LateFinish, ScheduleStart, ScheduleFinish, ActualStart
    ''' and ActualFinish form the task-time equivalent. The alphabetical rule scatters them across
    ''' E, L, S and A.
    ''' </summary>
    Public Const EarlyDate_of_IfcEventTime As String = "The earliest date on which an event can occur."
    Public Const EarlyFinish_of_IfcTaskTime As String = "The earliest date on which a task can be finished."
    Public Const EarlyStart_of_IfcTaskTime As String = "The earliest date on which a task can be started."
    ''' <summary>
    ''' Eastings opens the IfcMapConversion entries. The others are Northings, OrthogonalHeight,
    ''' Scale, XAxisAbscissa and XAxisOrdinate, found under N, O, S and X. Eastings and Northings
    ''' are written on one line each, unlike most long entries.
    ''' </summary>
    Public Const Eastings_of_IfcMapConversion As String = "Specifies the location along the easting of the coordinate system of the target map coordinate reference system."
    ''' <summary>
    ''' EccentricityInX, Y and Z of IfcConnectionPointEccentricity share one sentence and differ
    ''' only in the axis letter. The same three-axis pattern repeats for forces, moments, slippage,
    ''' stiffness and failure values elsewhere in the list.
    ''' </summary>
    Public Const EccentricityInX_of_IfcConnectionPointEccentricity As String =
        "Distance in x direction between the two points (or vertex points) engaged in the point connection."

    Public Const EccentricityInY_of_IfcConnectionPointEccentricity As String =
        "Distance in y direction between the two points (or vertex points) engaged in the point connection."

    Public Const EccentricityInZ_of_IfcConnectionPointEccentricity As String =
        "Distance in z direction between the two points (or vertex points) engaged in the point connection."

    ''' <summary>
    ''' EdgeElement, EdgeEnd, EdgeStart and Orientation describe IfcOrientedEdge. EdgeEnd and
    ''' EdgeStart also have IfcEdge entries. Each pair sorts IfcEdge before IfcOrientedEdge because
    ''' the entity part is compared after equal attribute parts.
    ''' </summary>
    Public Const EdgeElement_of_IfcOrientedEdge As String = "Edge entity used to construct this oriented edge."
    Public Const EdgeEnd_of_IfcEdge As String = "End point (vertex) of the edge."
    Public Const EdgeEnd_of_IfcOrientedEdge As String = "The end vertex of the oriented edge."

    Public Const EdgeGeometry_of_IfcEdgeCurve As String =
        "The curve which defines the shape and spatial location of the edge."

    ''' <summary>
    ''' EdgeList is listed for IfcEdgeLoop and IfcPath with near-identical texts. Ne_of_IfcEdgeLoop,
    ''' under N, describes the element count of that edge list.
    ''' </summary>
    Public Const EdgeList_of_IfcEdgeLoop As String =
        "A list of oriented edge entities which are concatenated together to form this path."

    Public Const EdgeList_of_IfcPath As String =
        "The list of oriented edges which are concatenated together to form this path."

    ''' <summary>
    ''' EdgeRadius for the L, U and Z profiles all use the symbol r2. FilletRadius uses r1 for the
    ''' same profiles plus T, and WebEdgeRadius of the T profile uses r3. The symbols are only in
    ''' the text, so a consumer that shows them depends on this wording staying in step across
    ''' entities.
    ''' </summary>
    Public Const EdgeRadius_of_IfcLShapeProfileDef As String = "Edge radius according the above illustration (= r2)."
    Public Const EdgeRadius_of_IfcUShapeProfileDef As String = "Edge radius according the above illustration (= r2)."
    Public Const EdgeRadius_of_IfcZShapeProfileDef As String = "Edge radius according the above illustration (= r2)."
    Public Const EdgeStart_of_IfcEdge As String = "Start point (vertex) of the edge."
    Public Const EdgeStart_of_IfcOrientedEdge As String = "The start vertex of the oriented edge."

    ''' <summary>
    ''' Edition and EditionDate of IfcClassification sit next to each other, since the longer name
    ''' follows the shorter. Version and VersionDate of IfcLibraryInformation follow the same
    ''' pattern near the end.
    ''' </summary>
    Public Const Edition_of_IfcClassification As String =
        "The edition or version of the classification system from which the classification notation is derived."

    Public Const EditionDate_of_IfcClassification As String =
        "The date on which the edition of the classification used became valid."

    Public Const Editors_of_IfcDocumentInformation As String =
        "The persons and/or organizations who have created this document or contributed to it."

    ''' <summary>
    ''' EffectiveDepth is one of the longer reinforcement descriptions. Its clauses are joined with
    ''' commas inside one literal rather than split across members.
    ''' </summary>
    Public Const EffectiveDepth_of_IfcReinforcementBarProperties As String =
        "The effective depth, i.e. the distance of the specific reinforcement cross section area or reinforcement configuration in a row, counted from a common specific reference point."

    Public Const ElectricCurrentExponent_of_IfcDimensionalExponents As String =
        "The power of the electric current base quantity."

    ''' <summary>
    ''' The document format description uses single quotes inside the literal. Single quotes need no
    ''' escaping in a VB string. Only a double quote would have to be doubled, and none appears in
    ''' this class's values.
    ''' </summary>
    Public Const ElectronicFormat_of_IfcDocumentInformation As String =
        "Describes the media type used in various internet protocols, also referred to as 'Content-type', or 'MIME-type (Multipurpose Internet Mail Extension), of the document being referenced."

    Public Const ElectronicMailAddresses_of_IfcTelecomAddress As String =
        "The list of Email addresses at which Email messages may be received."

    ''' <summary>
    ''' Elements of IfcDerivedUnit and Elements of IfcGeometricSet share the attribute name with
    ''' unrelated meanings. Exponent and Unit of IfcDerivedUnitElement, under E and U, describe the
    ''' members of the first set.
    ''' </summary>
    Public Const Elements_of_IfcDerivedUnit As String =
        "The group of units and their exponents that define the derived unit."

    Public Const Elements_of_IfcGeometricSet As String =
        "The geometric elements which make up the geometric set, these may be points, curves or surfaces; but are required to be of the same coordinate space dimensionality."

    Public Const ElementType_of_IfcElementType As String =
        "The type denotes a particular type that indicates the object further."

    Public Const ElementType_of_IfcSpatialElementType As String =
        "The type denotes a particular type that indicates the object further."

    ''' <summary>
    ''' Elevation of IfcBuildingStorey, ElevationOfRefHeight and ElevationOfTerrain of IfcBuilding,
    ''' and ElevationWithFlooring of IfcSpace sort together by their shared prefix. They cover three
    ''' different entities.
    ''' </summary>
    Public Const Elevation_of_IfcBuildingStorey As String =
        "Elevation of the base of this storey, relative to the 0,00 internal reference height of the building."

    Public Const ElevationOfRefHeight_of_IfcBuilding As String =
        "Elevation above sea level of the reference height used for all storey elevation measures, equals to height 0."

    Public Const ElevationOfTerrain_of_IfcBuilding As String =
        "Elevation above the minimal terrain level around the foot print of the building, given in elevation above sea level."

    Public Const ElevationWithFlooring_of_IfcSpace As String =
        "Level of flooring of this space; the average shall be taken, if the space ground surface is sloping or if there are level differences within this space."

    ''' <summary>
    ''' Enclosure of IfcBoxedHalfSpace is the only attribute described for that entity here.
    ''' AgreementFlag and BaseSurface of IfcHalfSpaceSolid, under A and B, describe attributes of
    ''' its parent entity.
    ''' </summary>
    Public Const Enclosure_of_IfcBoxedHalfSpace As String =
        "The box which bounds the resulting solid of the Boolean operation involving the half space solid for computational purposes only."

    ''' <summary>
    ''' EndParam for the three swept solids repeats one sentence, "The parameter value on the
    ''' Directrix at which the sweeping operation ends." StartParam under S mirrors it with
    ''' "commences". Keep the two triples in step when rewording.
    ''' </summary>
    Public Const EndParam_of_IfcFixedReferenceSweptAreaSolid As String =
        "The parameter value on the Directrix at which the sweeping operation ends."

    Public Const EndParam_of_IfcSurfaceCurveSweptAreaSolid As String =
        "The parameter value on the Directrix at which the sweeping operation ends."

    Public Const EndParam_of_IfcSweptDiskSolid As String =
        "The parameter value on the Directrix at which the sweeping operation ends."

    ''' <summary>
    ''' EndProfile and StartProfile of IfcSectionProperties go with SectionType under S. They
    ''' describe the two ends of a longitudinal section.
    ''' </summary>
    Public Const EndProfile_of_IfcSectionProperties As String =
        "The cross section profile at the end point of the longitudinal section."

    Public Const EndSweptArea_of_IfcExtrudedAreaSolidTapered As String = "The surface defining the end of the swept area."
    Public Const EndSweptArea_of_IfcRevolvedAreaSolidTapered As String = ""
    Public Const EndTime_of_IfcTimePeriod As String = "End time of the time period."
    Public Const EndTime_of_IfcTimeSeries As String = "The end time of a time series."

    ''' <summary>
    ''' EngagedIn of IfcPerson and Engages of IfcOrganization describe the two sides of
    ''' IfcPersonAndOrganization. ThePerson and TheOrganization, under T, describe that entity's own
    ''' attributes.
    ''' </summary>
    Public Const EngagedIn_of_IfcPerson As String =
        "The inverse relationship to IfcPersonAndOrganization relationships in which IfcPerson is engaged."

    Public Const Engages_of_IfcOrganization As String =
        "Inverse relationship to IfcPersonAndOrganization relationships in which IfcOrganization is engaged."

    ''' <summary>
    ''' EnumerationReference and EnumerationValues of IfcPropertyEnumeratedValue refer to
    ''' IfcPropertyEnumeration. EnumerationValues of IfcPropertyEnumeration follows directly,
    ''' because the entity parts are compared after equal attribute parts.
    ''' </summary>
    Public Const EnumerationReference_of_IfcPropertyEnumeratedValue As String =
        "Enumeration from which a enumeration value has been selected."

    Public Const EnumerationValues_of_IfcPropertyEnumeratedValue As String =
        "Enumeration values, which shall be listed in the referenced IfcPropertyEnumeration, if such a reference is provided."

    Public Const EnumerationValues_of_IfcPropertyEnumeration As String = "List of values that form the enumeration."

    Public Const Enumerators_of_IfcSimplePropertyTemplate As String =
        "Name of the property enumeration, and list of all valid enumerators being selectable values, assigned to the definition of the property."

    ''' <summary>
    ''' EventOccurenceTime of IfcEvent is spelled with a single "r" in the identifier. Code
    ''' referring to it must use that exact spelling, although letter case does not matter in VB.
    ''' </summary>
    Public Const EventOccurenceTime_of_IfcEvent As String = "The date and/or time at which an event occurs."

    Public Const EventTriggerType_of_IfcEvent As String =
        "Identifies the predefined types of event trigger from which the type required may be set."

    Public Const EventTriggerType_of_IfcEventType As String =
        "Identifies the predefined types of event trigger from which the type required may be set."

    Public Const ExceptionTimes_of_IfcWorkCalendar As String =
        "Set of times periods that define exceptions (non-working times) for the given working times including the base calendar, if provided."

    ''' <summary>
    ''' ExchangeRate, RateDateTime, RateSource, RelatedMonetaryUnit and RelatingMonetaryUnit
    ''' describe IfcCurrencyRelationship. As a worked case of the rate's meaning, a rate of 1.1
    ''' makes one unit of the relating currency equal to 1.1 units of the related currency. This
    ''' class does not convert amounts.
    ''' </summary>
    Public Const ExchangeRate_of_IfcCurrencyRelationship As String =
        "The currently agreed ratio of the amount of a related monetary unit that is equivalent to a unit amount of the relating monetary unit in a currency relationship."

    Public Const Exponent_of_IfcDerivedUnitElement As String = "The power that is applied to the unit attribute."

    ''' <summary>
    ''' Expression is listed for four entities with unrelated meanings. The property-table entry
    ''' says the expression is for information only, a rule stated in the text and not enforced
    ''' here.
    ''' </summary>
    Public Const Expression_of_IfcMaterialRelationship As String =
        "Information about the material relationship refering for example to the amount of related materials in the composite material."

    Public Const Expression_of_IfcPropertyDependencyRelationship As String =
        "Expression that further describes the nature of the dependency relation."

    Public Const Expression_of_IfcPropertyTableValue As String =
        "Expression for the derivation of defined values from the defining values, the expression is given for information only, i.e. no automatic processing can be expected from the expression."

    Public Const Expression_of_IfcSimplePropertyTemplate As String =
        "The expression used to store additional information for the property template depending on the PropertyType."

    ''' <summary>
    ''' Extent of IfcTextLiteralWithExtent follows BoxAlignment under B. Literal, Path and Placement
    ''' of IfcTextLiteral are under L and P.
    ''' </summary>
    Public Const Extent_of_IfcTextLiteralWithExtent As String = "The extent in the x and y direction of the text literal."
    Public Const ExternalReferenceForResources_of_IfcExternalReference As String =
        "Reference to all associations between this external reference and objects within the IfcResourceObjectSelect that are tagged by the external reference."

    ''' <summary>
    ''' ExtrudedDirection is described for a solid and for a surface. Depth of both entities is
    ''' under D, and ExtrusionAxis of the surface follows directly.
    ''' </summary>
    Public Const ExtrudedDirection_of_IfcExtrudedAreaSolid As String =
        "The direction in which the surface, provided by SweptArea is to be swept."

    Public Const ExtrudedDirection_of_IfcSurfaceOfLinearExtrusion As String = "The direction of the extrusion."
    Public Const ExtrusionAxis_of_IfcSurfaceOfLinearExtrusion As String = "The extrusion axis defined as vector."
    Public Const FaceSurface_of_IfcFaceSurface As String = "The surface which defines the internal shape of the face."
    Public Const FacsimileNumbers_of_IfcTelecomAddress As String = "The list of fax numbers at which fax messages may be received."
    ''' <summary>
    ''' This long value, like several around it, stays on one line instead of continuing after the
    ''' equals sign. Both layouts compile to the same constant, so the choice of layout has no
    ''' effect on callers.
    ''' </summary>
    Public Const Factor_of_IfcRelAssignsToGroupByFactor As String = "Factor provided as a ratio measure that identifies the fraction or weighted factor that applies to the group assignment."
    Public Const FamilyName_of_IfcPerson As String = "The name by which the family identity of the person may be recognized."
    Public Const FbsmFaces_of_IfcFaceBasedSurfaceModel As String = "The set of connected face sets comprising the face based surface model."
    ''' <summary>
    ''' FilletRadius has six entities. The I-shape entry is worded as prose, the L, T, U and Z
    ''' entries use the "(= r1)" symbol form, and the swept-disk polygonal entry describes a
    ''' different kind of fillet altogether. The attribute name alone does not say which geometry is
    ''' meant.
    ''' </summary>
    Public Const FilletRadius_of_IfcIShapeProfileDef As String = "The fillet between the web and the flange."
    Public Const FilletRadius_of_IfcLShapeProfileDef As String = "Fillet radius according the above illustration (= r1)."

    Public Const FilletRadius_of_IfcSweptDiskSolidPolygonal As String =
        "The fillet that is equally applied to all transitions between the segments of the IfcPolyline, providing the geometric representation for the Directrix."

    Public Const FilletRadius_of_IfcTShapeProfileDef As String = "Fillet radius according the above illustration (= r1)."
    Public Const FilletRadius_of_IfcUShapeProfileDef As String = "Fillet radius according the above illustration (= r1)."
    Public Const FilletRadius_of_IfcZShapeProfileDef As String = "Fillet radius according the above illustration (= r1)."
    ''' <summary>
    ''' FillStyles and ModelorDraughting describe IfcFillAreaStyle. ModelorDraughting has a
    ''' lower-case "or", while the curve-style and text-style entries use "Or". Because VB compares
    ''' identifiers without regard to case, the three names still sort and bind as the same
    ''' attribute part with different entity parts.
    ''' </summary>
    Public Const FillStyles_of_IfcFillAreaStyle As String = "The set of fill area styles to use in presenting visible curve segments, annotation fill areas or surfaces."
    Public Const FillsVoids_of_IfcElement As String =
        "Reference to the IfcRelFillsElement Relationship that puts the element as a filling into the opening created within another element."

    ''' <summary>
    ''' Finish and Start of IfcWorkTime give the times of day 24:00 and 0:00 in their texts.
    ''' RecurrencePattern of IfcWorkTime, under R, describes the further restriction they mention.
    ''' </summary>
    Public Const Finish_of_IfcWorkTime As String =
        "End date of the work time (24:00), that might be further restricted by a recurrence pattern."

    Public Const FinishTime_of_IfcWorkControl As String = "The finish time of the schedule."
    ''' <summary>
    ''' FirstMullionOffset and FirstTransomOffset are followed under S by SecondMullionOffset and
    ''' SecondTransomOffset of IfcWindowLiningProperties. The first pair says the transom is
    ''' measured along the z-axis; the second pair's transom text says x-axis. That difference
    ''' exists only in the literals.
    ''' </summary>
    Public Const FirstMullionOffset_of_IfcWindowLiningProperties As String =
        "Offset of the mullion centerline, measured along the x-axis of the window placement co-ordinate system."

    Public Const FirstOperand_of_IfcBooleanResult As String = "The first operand to be operated upon by the Boolean operation."
    Public Const FirstTransomOffset_of_IfcWindowLiningProperties As String =
        "Offset of the transom centerline, measured along the z-axis of the window placement co-ordinate system."

    Public Const FixedReference_of_IfcFixedReferenceSweptAreaSolid As String =
        "The direction providing the fixed axis1 (x-axis) direction for orienting the swept area during the sweeping operation along the Directrix."

    Public Const FixedUntilDate_of_IfcAppliedValue As String = "The date until which applied value is applicable."

    ''' <summary>
    ''' FlangeEdgeRadius, FlangeSlope and FlangeThickness each list the I-shape first, then the T, U
    ''' or Z shapes in alphabetical order of entity. The I-shape texts are full sentences, while the
    ''' others mostly use the symbol form.
    ''' </summary>
    Public Const FlangeEdgeRadius_of_IfcIShapeProfileDef As String =
        "Radius of the lower edges of the top flange and the upper edges of the bottom flange."

    Public Const FlangeEdgeRadius_of_IfcTShapeProfileDef As String = "Edge radius according the above illustration (= r2)."
    Public Const FlangeSlope_of_IfcIShapeProfileDef As String =
        "Slope of the lower faces of the top flange and of the upper faces of the bottom flange."

    Public Const FlangeSlope_of_IfcTShapeProfileDef As String = "Slope of flange of the profile."
    Public Const FlangeSlope_of_IfcUShapeProfileDef As String = "Slope of flange of the profile."
    Public Const FlangeThickness_of_IfcIShapeProfileDef As String = "Flange thickness of the I-shape."
    Public Const FlangeThickness_of_IfcTShapeProfileDef As String = "Constant wall thickness of flange (= tg)."
    Public Const FlangeThickness_of_IfcUShapeProfileDef As String = "Constant wall thickness of flange (= tg)."
    Public Const FlangeThickness_of_IfcZShapeProfileDef As String =
        "Constant wall thickness of flange, see illustration above (= tg)."

    ''' <summary>
    ''' FlangeWidth of the T and U profiles says "Flange lengths", while the Z profile says "Flange
    ''' length". All three use the symbol b, which Width of the C and L profiles also uses under W.
    ''' </summary>
    Public Const FlangeWidth_of_IfcTShapeProfileDef As String = "Flange lengths, see illustration above (= b)."
    Public Const FlangeWidth_of_IfcUShapeProfileDef As String = "Flange lengths, see illustration above (= b)."
    Public Const FlangeWidth_of_IfcZShapeProfileDef As String = "Flange length, see illustration above (= b)."

    ''' <summary>
    ''' FlowDirection and SystemType describe IfcDistributionPort. PredefinedType of that entity is
    ''' in the long PredefinedType run. The enumeration names in the text are not typed here.
    ''' </summary>
    Public Const FlowDirection_of_IfcDistributionPort As String =
        "Enumeration that identifies if this port is a Sink (inlet), a Source (outlet) or both a SinkAndSource."

    ''' <summary>
    ''' FontFamily, FontSize, FontStyle, FontVariant and FontWeight of IfcTextStyleFontModel sort
    ''' together by their shared prefix. The text-model entries, LetterSpacing, LineHeight,
    ''' TextAlign, TextDecoration, TextIndent, TextTransform and WordSpacing, are spread out because
    ''' they lack a common prefix.
    ''' </summary>
    Public Const FontFamily_of_IfcTextStyleFontModel As String =
        "The value is a prioritized list of font family names and/or generic family names."

    Public Const FontSize_of_IfcTextStyleFontModel As String = "The font size provides the size or height of the text font."
    Public Const FontStyle_of_IfcTextStyleFontModel As String =
        "The font style property selects between normal (sometimes referred to as 'roman' or 'upright'), italic and oblique faces within a font family."

    Public Const FontVariant_of_IfcTextStyleFontModel As String =
        "The font variant property selects between normal and small-caps."

    Public Const FontWeight_of_IfcTextStyleFontModel As String = "The font weight property selects the weight of the font."
    ''' <summary>
    ''' ForceX, ForceY and ForceZ, followed under M by MomentX, MomentY and MomentZ, describe
    ''' IfcStructuralLoadSingleForce. LinearForce*, LinearMoment* and PlanarForce* describe the
    ''' linear and planar load entities in the same axis pattern.
    ''' </summary>
    Public Const ForceX_of_IfcStructuralLoadSingleForce As String = "Force value in x-direction."
    Public Const ForceY_of_IfcStructuralLoadSingleForce As String = "Force value in y-direction."
    Public Const ForceZ_of_IfcStructuralLoadSingleForce As String = "Force value in z-direction."
    Public Const ForLayerSet_of_IfcMaterialLayerSetUsage As String =
        "The IfcMaterialLayerSet set to which the usage is applied."

    ''' <summary>
    ''' The six Formula entries share one sentence. They are ordered Area, Count, Length, Time,
    ''' Weight, Volume, with Weight before Volume. That order shows the rule used across this file:
    ''' names starting with V or W are sorted together as if the two letters were one, so "Vol"
    ''' comes after "Wei" as "Wol" would.
    ''' </summary>
    Public Const Formula_of_IfcQuantityArea As String = "A formula by which the quantity has been calculated."
    Public Const Formula_of_IfcQuantityCount As String = "A formula by which the quantity has been calculated."
    Public Const Formula_of_IfcQuantityLength As String = "A formula by which the quantity has been calculated."
    Public Const Formula_of_IfcQuantityTime As String = "A formula by which the quantity has been calculated."
    Public Const Formula_of_IfcQuantityWeight As String = "A formula by which the quantity has been calculated."
    Public Const Formula_of_IfcQuantityVolume As String = "A formula by which the quantity has been calculated."
    ''' <summary>
    ''' ForProfileEndSet of the tapering usage sorts before ForProfileSet of the plain usage because
    ''' "ForProfileE" comes before "ForProfileS". ForLayerSet of IfcMaterialLayerSetUsage, just
    ''' before these, is the layer-set equivalent.
    ''' </summary>
    Public Const ForProfileEndSet_of_IfcMaterialProfileSetUsageTapering As String =
        "The second IfcMaterialProfileSet set to which the usage is applied."

    Public Const ForProfileSet_of_IfcMaterialProfileSetUsage As String =
        "The IfcMaterialProfileSet set to which the usage is applied."

    ''' <summary>
    ''' Fraction of IfcMaterialConstituent describes a share of a total. As a worked case,
    ''' constituents with fractions 0.25 and 0.75 would together cover the whole set. No sum check
    ''' exists here.
    ''' </summary>
    Public Const Fraction_of_IfcMaterialConstituent As String =
        "Optional provision of a fraction of the total amount (volume or weight) that applies to the IfcMaterialConstituentSet that is contributed by this IfcMaterialConstituent."

    ''' <summary>
    ''' FrameDepth and FrameThickness are each described for IfcPermeableCoveringProperties and
    ''' IfcWindowPanelProperties. The permeable-covering texts add a clause about including the
    ''' covering, and the two pairs otherwise share wording.
    ''' </summary>
    Public Const FrameDepth_of_IfcPermeableCoveringProperties As String =
        "Depth of panel frame (used to include the permeable covering), measured from front face to back face horizontally (i.e. perpendicular to the window or door (elevation) plane."

    Public Const FrameDepth_of_IfcWindowPanelProperties As String =
        "Depth of panel frame, measured from front face to back face horizontally (i.e. perpendicular to the window (elevation) plane."

    Public Const FrameThickness_of_IfcPermeableCoveringProperties As String =
        "Width of panel frame (used to include the permeable covering), measured from inside of panel (at permeable covering) to outside of panel (at lining), i.e. parallel to the window or door (elevation) plane."

    Public Const FrameThickness_of_IfcWindowPanelProperties As String =
        "Width of panel frame, measured from inside of panel (at glazing) to outside of panel (at lining), i.e. parallel to the window (elevation) plane."

    Public Const FreeFloat_of_IfcTaskTime As String =
        "The amount of time during which the start or finish of a task may be varied without any effect on the overall programme of work."

    Public Const FrictionCoefficient_of_IfcTendon As String =
        "The friction coefficient between tendon and tendon sheet while the tendon is unbonded."

    ''' <summary>
    ''' GeodeticDatum, Description, Name and VerticalDatum describe IfcCoordinateReferenceSystem.
    ''' HasCoordinateOperation of the same entity is under H, and MapProjection, MapUnit and MapZone
    ''' of IfcProjectedCRS are under M.
    ''' </summary>
    Public Const GeodeticDatum_of_IfcCoordinateReferenceSystem As String = "Name by which this datum is identified."
    Public Const Girth_of_IfcCShapeProfileDef As String = "Lengths of girth, see illustration above (= c)."
    Public Const GivenName_of_IfcPerson As String =
        "The name by which a person is known within a family and by which he or she may be familiarly recognized."

    Public Const GivingApproval_of_IfcApproval As String =
        "The actor that is acting in the role specified at IfcOrganization or individually at IfcPerson and giving an approval."

    ''' <summary>
    ''' GlobalId of IfcRoot is a single short literal. The description does not constrain the
    ''' identifier's format, and nothing here validates one.
    ''' </summary>
    Public Const GlobalId_of_IfcRoot As String = "Assignment of a globally unique identifier within the entire software world."
    Public Const GlobalOrLocal_of_IfcStructuralActivity As String =
        "Indicates whether the load directions refer to the global coordinate system (global to the analysis model, i.e. as established by IfcStructuralAnalysisModel."

    Public Const Green_of_IfcColourRgb As String = "The intensity of the green colour component."
    Public Const HasApprovals_of_IfcProperty As String = "User-defined approvals for the property."

    ''' <summary>
    ''' The Has* names from HasApprovals to HasTextures form a long run sorted by the letter after
    ''' "Has". Within a name the entity parts are sorted too: HasAssociations lists
    ''' IfcObjectDefinition before IfcPropertyDefinition.
    ''' </summary>
    Public Const HasAssignments_of_IfcObjectDefinition As String =
        "Reference to the relationship objects, that assign (by an association relationship) other subtypes of IfcObject to this object instance."

    Public Const HasAssociations_of_IfcObjectDefinition As String =
        "Reference to the relationship objects, that associates external references or other resource definitions to the object."

    Public Const HasAssociations_of_IfcPropertyDefinition As String =
        "Reference to the relationship IfcRelAssociates and thus to those externally defined concepts, like classifications, documents, or library information, which are associated to the property definition."

    Public Const HasColours_of_IfcTessellatedFaceSet As String =
        "Reference to the indexed colour map providing the corresponding colour RGB values to the faces of the subtypes of IfcTessellatedFaceSet."

    Public Const HasConstraints_of_IfcProperty As String = "User-defined constraints for the property."

    Public Const HasContext_of_IfcObjectDefinition As String =
        "References to the context providing context information such as project unit or representation context."

    Public Const HasContext_of_IfcPropertyDefinition As String = ""

    Public Const HasControlElements_of_IfcDistributionFlowElement As String =
        "Reference to the relationship object that relates control elements."

    Public Const HasCoordinateOperation_of_IfcCoordinateReferenceSystem As String =
        "Indicates conversion between coordinate systems."

    Public Const HasCoordinateOperation_of_IfcGeometricRepresentationContext As String =
        "Indicates conversion between coordinate systems."

    ''' <summary>
    ''' HasCoverings is described for IfcElement and IfcSpace, and each text names its own
    ''' relationship entity. CoversElements and CoversSpaces of IfcCovering, under C, describe the
    ''' reverse side.
    ''' </summary>
    Public Const HasCoverings_of_IfcElement As String =
        "Reference to IfcCovering by virtue of the objectified relationship IfcRelCoversBldgElement."

    Public Const HasCoverings_of_IfcSpace As String =
        "Reference to IfcCovering by virtue of the objectified relationship IfcRelCoversSpaces."

    Public Const HasDocumentReferences_of_IfcDocumentInformation As String =
        "The document references to which the document applies"

    ''' <summary>
    ''' HasExternalReference, singular, and HasExternalReferences, plural, are two different
    ''' attribute parts. All singular entries come first, then all plural ones, because the plural
    ''' name is longer with the same prefix. Code must use the exact form each entity carries.
    ''' </summary>
    Public Const HasExternalReference_of_IfcActorRole As String =
        "Reference to external information, e.g. library, classification, or document information, which is associated with the actor role."

    Public Const HasExternalReference_of_IfcAppliedValue As String =
        "Reference to an external reference, e.g. library, classification, or document information, that is associated to the IfcAppliedValue."

    Public Const HasExternalReference_of_IfcContextDependentUnit As String =
        "Reference to external information, e.g. library, classification, or document information, which is associated with the context dependent unit."

    Public Const HasExternalReference_of_IfcConversionBasedUnit As String =
        "Reference to external information, e.g. library, classification, or document information, which is associated with the conversion-based unit."

    Public Const HasExternalReference_of_IfcProfileDef As String =
        "Reference to external information, e.g. library, classification, or document information, which is associated with the profile."

    Public Const HasExternalReference_of_IfcTimeSeries As String =
        "Reference to an external reference, e.g. library, classification, or document information, that is associated to the IfcTimeSeries."

    Public Const HasExternalReferences_of_IfcApproval As String =
        "Reference to external references, e.g. library, classification, or document information, that are associated to the Approval."

    Public Const HasExternalReferences_of_IfcConstraint As String =
        "Reference to an external references, e.g. library, classification, or document information, that are associated to the constraint."

    Public Const HasExternalReferences_of_IfcMaterialDefinition As String =
        "Reference to external references, e.g. library, classification, or document information, that are associated to the material."

    Public Const HasExternalReferences_of_IfcPhysicalQuantity As String =
        "Reference to an external reference, e.g. library, classification, or document information, that is associated to the quantity."

    Public Const HasExternalReferences_of_IfcPropertyAbstraction As String =
        "Reference to an external reference, e.g. library, classification, or document information, that is associated to the property definition."

    Public Const HasFillings_of_IfcOpeningElement As String =
        "Reference to the Filling Relationship that is used to assign Elements as Fillings for this Opening Element."

    Public Const HasIntersections_of_IfcGridAxis As String =
        "The reference to a set of 's, that connect other grid axes to this grid axis."

    Public Const HasLibraryReferences_of_IfcLibraryInformation As String =
        "The library references to which the library information applies."

    Public Const HasOpenings_of_IfcElement As String =
        "Reference to the IfcRelVoidsElement relationship that creates an opening in an element."

    ''' <summary>
    ''' HasPorts of IfcDistributionElement and ContainedIn of IfcPort use the same text. The two
    ''' constants describe opposite ends of one relationship.
    ''' </summary>
    Public Const HasPorts_of_IfcDistributionElement As String = "Reference to the element to port connection relationship."
    Public Const HasProjections_of_IfcElement As String =
        "Projection relationship that adds a feature (using a Boolean union) to the IfcBuildingElement."

    ''' <summary>
    ''' HasProperties has four entities with differing texts, from "Contained set of properties."
    ''' for IfcPropertySet to the longer material and profile entries. The name alone does not fix
    ''' the wording.
    ''' </summary>
    Public Const HasProperties_of_IfcComplexProperty As String =
        "Set of properties that can be used within this complex property (may include other complex properties)."

    Public Const HasProperties_of_IfcMaterialDefinition As String =
        "Material properties assigned to instances of subtypes of IfcMaterialDefinition."

    Public Const HasProperties_of_IfcProfileDef As String =
        "Additional properties of the profile, for example mechanical properties."

    Public Const HasProperties_of_IfcPropertySet As String = "Contained set of properties."

    ''' <summary>
    ''' HasPropertySets of IfcTypeObject and HasPropertyTemplates follow HasProperties by length of
    ''' common prefix. HasPropertyTemplates has a complex-template and a set-template entry with
    ''' unrelated wording.
    ''' </summary>
    Public Const HasPropertySets_of_IfcTypeObject As String =
        "Set list of unique property sets, that are associated with the object type and are common to all object occurrences referring to this object type."

    Public Const HasPropertyTemplates_of_IfcComplexPropertyTemplate As String = "Reference to a set of property templates."

    Public Const HasPropertyTemplates_of_IfcPropertySetTemplate As String =
        "Set of IfcPropertyTemplate's that are defined within the scope of the IfcPropertySetTemplate."

    Public Const HasQuantities_of_IfcPhysicalComplexQuantity As String =
        "Set of physical quantities that are grouped by this complex physical quantity according to a given discrimination."

    Public Const HasReferences_of_IfcClassification As String =
        "The classification references to which the classification applies."

    Public Const HasReferences_of_IfcClassificationReference As String =
        "The parent classification references to which this child classification reference applies."

    ''' <summary>
    ''' HasRepresentation of IfcMaterial is singular, and HasResults follows it by alphabetical
    ''' order. RepresentedMaterial of IfcMaterialDefinitionRepresentation, under R, describes the
    ''' reverse link.
    ''' </summary>
    Public Const HasRepresentation_of_IfcMaterial As String =
        "Reference to the IfcMaterialDefinitionRepresentation that provides presentation information to a representation common to this material in style definitions."

    Public Const HasResults_of_IfcStructuralAnalysisModel As String =
        "References to all result groups available for this structural analysis model."

    ''' <summary>
    ''' HasShapeAspects has identical text for IfcProductDefinitionShape and IfcRepresentationMap.
    ''' PartOfProductDefinitionShape of IfcShapeAspect, under P, names both as possible owners.
    ''' </summary>
    Public Const HasShapeAspects_of_IfcProductDefinitionShape As String =
        "Reference to the shape aspect that represents part of the shape or its feature distinctively."

    Public Const HasShapeAspects_of_IfcRepresentationMap As String =
        "Reference to the shape aspect that represents part of the shape or its feature distinctively."

    Public Const HasSubContexts_of_IfcGeometricRepresentationContext As String =
        "The set of IfcGeometricRepresentationSubContexts that refer to this IfcGeometricRepresentationContext."

    Public Const HasTextureMaps_of_IfcFace As String = ""

    Public Const HasTextures_of_IfcTessellatedFaceSet As String =
        "Reference to the indexed texture map providing the corresponding texture coordinates to the vertices bounding the faces of the subtypes of IfcTessellatedFaceSet."

    ''' <summary>
    ''' HatchLineAngle, HatchLineAppearance, PatternStart, PointOfReferenceHatchLine and
    ''' StartOfNextHatchLine describe IfcFillAreaStyleHatching. Only the first two sort together.
    ''' </summary>
    Public Const HatchLineAngle_of_IfcFillAreaStyleHatching As String =
        "A plane angle measure determining the direction of the parallel hatching lines."

    Public Const HatchLineAppearance_of_IfcFillAreaStyleHatching As String = "The curve style of the hatching lines."
    ''' <summary>
    ''' Height has four entities. The pixel-texture entry is a pixel count, while the three solids
    ''' describe lengths. Width_of_IfcPixelTexture, under W, is the matching pixel count in the S
    ''' direction.
    ''' </summary>
    Public Const Height_of_IfcPixelTexture As String = "The number of pixels in height (T) direction."

    Public Const Height_of_IfcRectangularPyramid As String =
        "The height of the apex above the plane of the base, measured in the direction of the placement Z axis, the SELF\IfcCsgPrimitive3D."

    Public Const Height_of_IfcRightCircularCone As String =
        "The distance between the base of the cone and the apex."

    Public Const Height_of_IfcRightCircularCylinder As String =
        "The distance between the planar circular faces of the cylinder."

    ''' <summary>
    ''' Identification has ten entities, and Identifier follows with three more. The two are
    ''' different attribute names. IfcApproval, IfcPresentationLayerAssignment and IfcTableColumn
    ''' use Identifier, while the rest use Identification.
    ''' </summary>
    Public Const Identification_of_IfcAsset As String =
        "A unique identification assigned to an asset that enables its differentiation from other assets."

    Public Const Identification_of_IfcControl As String = "An identifying designation given to a control It is the identifier at the occurrence level."
    Public Const Identification_of_IfcDocumentInformation As String = "Identifier that uniquely identifies a document."
    Public Const Identification_of_IfcExternalReference As String =
        "The Identification provides a unique identifier of the referenced item within the external source (classification, document or library)."

    Public Const Identification_of_IfcOrganization As String = "Identification of the organization."
    Public Const Identification_of_IfcPerson As String = "Identification of the person."
    Public Const Identification_of_IfcProcess As String = "An identifying designation given to a process or activity."
    Public Const Identification_of_IfcResource As String = "An identifying designation given to a resource."
    Public Const Identification_of_IfcTypeProcess As String = "An identifying designation given to a process type."
    Public Const Identification_of_IfcTypeResource As String = "An identifying designation given to a resource type."
    Public Const Identifier_of_IfcApproval As String = "A computer interpretable identifier by which the approval is known."
    Public Const Identifier_of_IfcPresentationLayerAssignment As String = "An (internal) identifier assigned to the layer."

    Public Const Identifier_of_IfcTableColumn As String =
        "The Identifier identifies the column within the table."

    Public Const ImplicitOuter_of_IfcCurveBoundedSurface As String = ""

    ''' <summary>
    ''' ImpliedOrder spells out three cases, TRUE, FALSE and UNKNOWN. The LayerBlocked, LayerFrozen
    ''' and LayerOn entries use the same three-valued wording. These cases are stated only in text;
    ''' the class holds no logical values.
    ''' </summary>
    Public Const ImpliedOrder_of_IfcRelInterferesElements As String =
        "Logical value indicating whether the interference geometry should be subtracted from the RelatingElement (if TRUE), or whether it should be either subtracted from the RelatingElement or the RelatedElement (if FALSE), or whether no indication can be provided (if UNKNOWN)."

    Public Const IncorporationDate_of_IfcAsset As String =
        "The date on which an asset was incorporated into the works, installed, constructed, erected or completed."

    ''' <summary>
    ''' InnerBoundaries has three entities. InnerCurves, InnerFilletRadius, InnerRadius and
    ''' InnerReference follow, since they share the "Inner" prefix and differ after it.
    ''' </summary>
    Public Const InnerBoundaries_of_IfcAnnotationFillArea As String =
        "A set of inner curves that define the inner boundaries of the fill area."

    Public Const InnerBoundaries_of_IfcCurveBoundedPlane As String = "An optional set of inner boundaries."

    Public Const InnerBoundaries_of_IfcRelSpaceBoundary1stLevel As String =
        "Reference to the inner boundaries of the space boundary."

    Public Const InnerCurves_of_IfcArbitraryProfileDefWithVoids As String =
        "Set of bounded curves, defining the inner boundaries of the arbitrary profile."

    Public Const InnerFilletRadius_of_IfcRectangleHollowProfileDef As String = "Inner corner radius."

    ''' <summary>
    ''' InnerRadius and Radius of IfcSweptDiskSolid describe a hole and a disk. As a worked case of
    ''' their relation, a Radius of 10 with an InnerRadius of 4 would leave a wall of 6.
    ''' WallThickness_of_IfcCircleHollowProfileDef, under W, states a similar difference for its own
    ''' profile.
    ''' </summary>
    Public Const InnerRadius_of_IfcSweptDiskSolid As String =
        "This attribute is optional, if present it defines the radius of a circular hole in the centre of the disk."

    ''' <summary>
    ''' InnerReference, InstanceName, ListPositions, AttributeIdentifier and TypeIdentifier describe
    ''' IfcReference. ListPositions says positions start at 1, so its first instance is at position
    ''' 1, not 0.
    ''' </summary>
    Public Const InnerReference_of_IfcReference As String = "Optional reference to an inner value for ENTITY, SELECT, SET, or LIST attributes."

    Public Const InstanceName_of_IfcReference As String =
        "Optionally identifies an instance within a collection according to name."

    Public Const IntendedUse_of_IfcDocumentInformation As String = "Intended use for this document."

    ''' <summary>
    ''' This light-source entry holds the word "ligth" inside its literal. Because the value is a
    ''' constant, whatever text it holds is copied unchanged into every caller at compile time.
    ''' </summary>
    Public Const Intensity_of_IfcLightSource As String =
        "Definition from VRML97 - ISO/IEC 14772-1:1997: The intensity field specifies the brightness of the direct emission from the ligth."

    Public Const Intent_of_IfcRelAssociatesConstraint As String =
        "The intent of the constraint usage with regard to its related IfcConstraint and IfcObjects, IfcPropertyDefinitions or IfcRelationships."

    Public Const InterferenceGeometry_of_IfcRelInterferesElements As String =
        "The geometric shape representation of the interference geometry that is provided in the object coordinate system of the RelatingElement (mandatory) and in the object coordinate system of the RelatedElement (optionally)."

    Public Const InterferenceType_of_IfcRelInterferesElements As String =
        "Optional identifier that describes the nature of the interference."

    Public Const InterferesElements_of_IfcElement As String =
        "Reference to the interference relationship to indicate the element that interferes."

    Public Const InternalFilletRadius_of_IfcCShapeProfileDef As String =
        "Internal fillet radius according the above illustration (= r1)."

    Public Const InternalLocation_of_IfcPostalAddress As String = "An organization defined address for internal mail delivery."
    ''' <summary>
    ''' InternalOrExternalBoundary and PhysicalOrVirtualBoundary of IfcRelSpaceBoundary each name
    ''' two choices in the text. ConnectionGeometry, RelatedBuildingElement and RelatingSpace of the
    ''' same entity are under C and R.
    ''' </summary>
    Public Const InternalOrExternalBoundary_of_IfcRelSpaceBoundary As String =
        "Defines, whether the Space Boundary is internal (Internal), or external, i.e. adjacent to open space (that can be an partially enclosed space, such as terrace (External)."

    Public Const IntersectingAxes_of_IfcVirtualGridIntersection As String =
        "Two grid axes which intersects at exactly one intersection (see also informal proposition at IfcGrid)."

    Public Const Interval_of_IfcRecurrencePattern As String =
        "An interval can be given according to the pattern type."

    Public Const InvisibleSegmentLength_of_IfcCurveStyleFontPattern As String =
        "The length of the invisible segment in the pattern definition."

    ''' <summary>
    ''' The Is* run starts here and runs from IsActingUpon to IsVentilated in alphabetical order of
    ''' the rest of the name. Like the Has* run, it holds mostly relationship descriptions.
    ''' </summary>
    Public Const IsActingUpon_of_IfcActor As String = "Reference to the relationship that associates the actor to an object."
    Public Const IsConnectionRealization_of_IfcElement As String =
        "Reference to the connection relationship with realizing element."

    Public Const IsCritical_of_IfcTaskTime As String =
        "A flag which identifies whether a scheduled task is a critical item within the programme."

    Public Const IsDeclaredBy_of_IfcObject As String =
        "Link to the relationship object pointing to the declaring object that provides the object definitions for this object occurrence."

    Public Const IsDecomposedBy_of_IfcObjectDefinition As String =
        "References to the decomposition relationship being an aggregation."

    Public Const IsDefinedBy_of_IfcContext As String =
        "Set of relationships to property set definitions attached to this context."

    Public Const IsDefinedBy_of_IfcObject As String =
        "Set of relationships to property set definitions attached to this object."

    Public Const IsDefinedBy_of_IfcPropertySetDefinition As String =
        "Relation to the property set template, via the objectified relationship IfcRelDefinesByTemplate, that, if given, provides the definition template for the property set or quantity set and its properties."

    ''' <summary>
    ''' IsGroupedBy of IfcGroup refers to the relationship whose RelatingGroup is described under R.
    ''' Factor_of_IfcRelAssignsToGroupByFactor, under F, describes a weighted form of that
    ''' assignment.
    ''' </summary>
    Public Const IsGroupedBy_of_IfcGroup As String =
        "Reference to the relationship IfcRelAssignsToGroup that assigns the one to many group members to the IfcGroup object."

    Public Const IsHeading_of_IfcTableRow As String =
        "Flag which identifies if the row is a heading row or a row which contains row values."

    Public Const IsInterferedByElements_of_IfcElement As String =
        "Reference to the interference relationship to indicate the element that is interfered."

    Public Const IsLinear_of_IfcStructuralResultGroup As String =
        "This value allows to easily recognize whether a linear analysis has been applied (allowing the superposition of analysis results)."

    Public Const IsMappedBy_of_IfcSurfaceTexture As String =
        "Texture coordinates, either provided by a corresponding list of texture vertices to vertex-based geometric items or by a texture coordinate generator, that applies the surface texture to the surfaces of the geometric items."

    Public Const IsMilestone_of_IfcTask As String = "Identifies whether a task is a milestone task (=TRUE) or not (= FALSE)."

    Public Const IsNestedBy_of_IfcObjectDefinition As String =
        "References to the decomposition relationship being a nesting."

    Public Const IsOverAllocated_of_IfcResourceTime As String =
        "Indicates that the resource is scheduled in excess of its capacity."

    ''' <summary>
    ''' IsPointedTo and IsPointer of IfcDocumentInformation describe the two directions of
    ''' IfcDocumentInformationRelationship. RelatedDocuments and RelatingDocument of that
    ''' relationship, under R, describe its own ends.
    ''' </summary>
    Public Const IsPointedTo_of_IfcDocumentInformation As String =
        "An inverse relationship from the IfcDocumentInformationRelationship to the related documents."

    Public Const IsPointer_of_IfcDocumentInformation As String =
        "An inverse relationship from the IfcDocumentInformationRelationship to the relating document."

    ''' <summary>
    ''' IsPredecessorTo and IsSuccessorFrom of IfcProcess sort apart, under P and S within the Is*
    ''' run. RelatedProcess, RelatingProcess, SequenceType and TimeLag of IfcRelSequence describe
    ''' the sequence itself.
    ''' </summary>
    Public Const IsPredecessorTo_of_IfcProcess As String =
        "Dependency between two activities, it refers to the subsequent activity for which this activity is the predecessor."

    Public Const IsRelatedBy_of_IfcOrganization As String =
        "The inverse relationship for relationship RelatedOrganizations of IfcOrganizationRelationship."

    Public Const IsRelatedWith_of_IfcApproval As String = "The set of relationships by which this approval is related to others."

    Public Const IsRelatedWith_of_IfcMaterial As String =
        "Reference to a material relationship indicating that this material is a part (or constituent) in a material composite."

    Public Const IsSuccessorFrom_of_IfcProcess As String =
        "Dependency between two activities, it refers to the previous activity for which this activity is the successor."

    Public Const IsTypedBy_of_IfcObject As String =
        "Set of relationships to the object type that provides the type definitions for this object occurrence."

    Public Const IsVentilated_of_IfcMaterialLayer As String = "Indication of whether the material layer represents an air layer (or cavity)."
    Public Const Item_of_IfcStyledItem As String = "A geometric representation item to which the style is assigned."
    Public Const Items_of_IfcRepresentation As String = "Set of geometric representation items that are defined for this representation."
    Public Const Jurisdiction_of_IfcInventory As String = "The organizational unit to which the inventory is applicable."
    ''' <summary>
    ''' KnotMultiplicities, Knots, KnotSpec, KnotUUpper and KnotVUpper sort by case-insensitive
    ''' comparison. That puts KnotSpec after Knots, because "knots" is a prefix of "knotspec", and
    ''' it puts KnotUUpper after KnotSpec.
    ''' </summary>
    Public Const KnotMultiplicities_of_IfcBSplineCurveWithKnots As String = "The multiplicities of the knots."
    Public Const Knots_of_IfcBSplineCurveWithKnots As String = "The list of distinct knots used to define the B-spline basis functions."
    Public Const KnotSpec_of_IfcBSplineCurveWithKnots As String = "The description of the knot type."
    Public Const KnotSpec_of_IfcBSplineSurfaceWithKnots As String = "The description of the knot type."
    ''' <summary>
    ''' KnotUUpper and KnotVUpper count distinct knots. As a worked case, a u direction with knots
    ''' 0, 0.5 and 1 has a KnotUUpper of 3 whatever the multiplicities are. UKnots and
    ''' UMultiplicities, under U, describe those lists.
    ''' </summary>
    Public Const KnotUUpper_of_IfcBSplineSurfaceWithKnots As String = "The number of distinct knots in the u parameter direction."
    Public Const KnotVUpper_of_IfcBSplineSurfaceWithKnots As String = "The number of distinct knots in the v parameter direction."
    Public Const Label_of_IfcCompositeProfileDef As String = "The name by which the composition may be referred to."
    Public Const Label_of_IfcDerivedProfileDef As String = "The name by which the transformation may be referred to."
    Public Const LagValue_of_IfcLagTime As String = "Value of the time lag selected as being either a ratio or a time measure."
    Public Const LandTitleNumber_of_IfcSite As String = "The land title number (designation of the site within a regional system)."
    Public Const Language_of_IfcLibraryReference As String = "The language in which a library reference is expressed."

    ''' <summary>
    ''' LastModifiedDate, LastModifyingApplication and LastModifyingUser of IfcOwnerHistory refer to
    ''' each other by name in their texts. Renaming one constant would not update those in-text
    ''' names.
    ''' </summary>
    Public Const LastModifiedDate_of_IfcOwnerHistory As String =
        "Date and Time expressed in UTC (Universal Time Coordinated, formerly Greenwich Mean Time or GMT) at which the last modification was made by LastModifyingUser and LastModifyingApplication."

    Public Const LastModifyingApplication_of_IfcOwnerHistory As String = "Application used to make the last modification."
    Public Const LastModifyingUser_of_IfcOwnerHistory As String =
        "User who carried out the last modification using LastModifyingApplication."

    Public Const LastRevisionTime_of_IfcDocumentInformation As String = "Date and time stamp when this document version was created."

    Public Const LastUpdateDate_of_IfcInventory As String =
        "The date on which the last update of the inventory was carried out."

    Public Const LateDate_of_IfcEventTime As String = "The latest date on which an event can occur."
    Public Const LateFinish_of_IfcTaskTime As String = "The latest date on which a task can be finished."
    Public Const LateStart_of_IfcTaskTime As String = "The latest date on which a task can be started."
    Public Const LayerAssignment_of_IfcRepresentationItem As String = "Assignment of the representation item to a single or multiple layer(s)."
    Public Const LayerAssignments_of_IfcRepresentation As String = "Assignment of the whole representation to a single or multiple layer(s)."

    ''' <summary>
    ''' LayerBlocked, LayerFrozen and LayerOn of IfcPresentationLayerWithStyle share one sentence
    ''' pattern, changing only the quoted state words. LayerStyles of the same entity follows after
    ''' LayerSetName because "LayerSt" sorts after "LayerSe".
    ''' </summary>
    Public Const LayerBlocked_of_IfcPresentationLayerWithStyle As String =
        "A logical setting, TRUE indicates that the layer is set to 'Blocked', FALSE that the layer is set to 'Not blocked', UNKNOWN that such information is not available."

    Public Const LayerFrozen_of_IfcPresentationLayerWithStyle As String =
        "A logical setting, TRUE indicates that the layer is set to 'Frozen', FALSE that the layer is set to 'Not frozen', UNKNOWN that such information is not available."

    Public Const LayerOn_of_IfcPresentationLayerWithStyle As String =
        "A logical setting, TRUE indicates that the layer is set to 'On', FALSE that the layer is set to 'Off', UNKNOWN that such information is not available."

    Public Const LayerSetDirection_of_IfcMaterialLayerSetUsage As String =
        "Orientation of the material layer set relative to element reference geometry."

    Public Const LayerSetName_of_IfcMaterialLayerSet As String = "The name by which the IfcMaterialLayerSet is known."
    Public Const LayerStyles_of_IfcPresentationLayerWithStyle As String =
        "Assignment of presentation styles to the layer to provide a default style for representation items."

    ''' <summary>
    ''' LayerThickness of IfcMaterialLayer feeds the total described by
    ''' TotalThickness_of_IfcMaterialLayerSet under T. As a worked case of that sum, layers of 0.1,
    ''' 0.05 and 0.2 give a total of 0.35. The function named in that text is not part of this
    ''' class.
    ''' </summary>
    Public Const LayerThickness_of_IfcMaterialLayer As String = "The thickness of the material layer."
    Public Const LegSlope_of_IfcLShapeProfileDef As String = "Slope of the inner face of each leg of the profile."
    Public Const LengthExponent_of_IfcDimensionalExponents As String = "The power of the length base quantity."
    Public Const LengthValue_of_IfcQuantityLength As String = "Length measure value of this quantity."

    Public Const LetterSpacing_of_IfcTextStyleTextModel As String =
        "The length unit indicates an addition to the default space between characters."

    ''' <summary>
    ''' Level of IfcApproval is a short literal that ends after "Draft v.". The value is stored
    ''' exactly as written.
    ''' </summary>
    Public Const Level_of_IfcApproval As String = "Level of the approval e.g. Draft v."
    Public Const LevelingDelay_of_IfcResourceTime As String =
        "Indicates a delay in the ScheduleStart caused by leveling."

    Public Const LibraryInfoForObjects_of_IfcLibraryInformation As String =
        "The library information with which objects are associated."

    Public Const LibraryRefForObjects_of_IfcLibraryReference As String =
        "The library reference with which objects are associated."

    Public Const LifeCyclePhase_of_IfcPerformanceHistory As String = "Describes the applicable building life-cycle phase."
    Public Const LightColour_of_IfcLightSource As String =
        "Definition from ISO/CD 10303-46:1992: Based on the current lighting model, the colour of the light to be used for shading."

    Public Const LightDistributionCurve_of_IfcLightIntensityDistribution As String =
        "Standardized light distribution curve used to define the luminous intensity of the light in all directions."

    Public Const LightDistributionDataSource_of_IfcLightSourceGoniometric As String =
        "The data source from which light distribution data is obtained."

    Public Const LightEmissionSource_of_IfcLightSourceGoniometric As String =
        "Identifies the types of light emitter from which the type required may be set."

    ''' <summary>
    ''' The six linear-load entries use the word "Linear" in both the attribute name and the text.
    ''' The matching single-force entries, ForceX and MomentX, lack that prefix and sort under F and
    ''' M.
    ''' </summary>
    Public Const LinearForceX_of_IfcStructuralLoadLinearForce As String = "Linear force value in x-direction."
    Public Const LinearForceY_of_IfcStructuralLoadLinearForce As String = "Linear force value in y-direction."
    Public Const LinearForceZ_of_IfcStructuralLoadLinearForce As String = "Linear force value in z-direction."
    Public Const LinearMomentX_of_IfcStructuralLoadLinearForce As String = "Linear moment about the x-axis."
    Public Const LinearMomentY_of_IfcStructuralLoadLinearForce As String = "Linear moment about the y-axis."
    Public Const LinearMomentZ_of_IfcStructuralLoadLinearForce As String = "Linear moment about the z-axis."

    Public Const LineHeight_of_IfcTextStyleTextModel As String =
        "The property sets the distance between two adjacent lines' baselines."

    ''' <summary>
    ''' LiningDepth, LiningOffset and LiningThickness each list the door then the window entity.
    ''' LiningToPanelOffsetX and Y follow in the same door-then-window order, because the entity
    ''' names are compared after equal attribute parts.
    ''' </summary>
    Public Const LiningDepth_of_IfcDoorLiningProperties As String =
        "Depth of the door lining, measured perpendicular to the plane of the door lining."

    Public Const LiningDepth_of_IfcWindowLiningProperties As String =
        "Depth of the window lining (dimension measured perpendicular to window elevation plane)."

    Public Const LiningOffset_of_IfcDoorLiningProperties As String =
        "Offset (dimension in plane perpendicular to door leaf) of the door lining."

    Public Const LiningOffset_of_IfcWindowLiningProperties As String = "Offset of the window lining."

    Public Const LiningThickness_of_IfcDoorLiningProperties As String =
        "Thickness of the door lining as explained in the figure above."

    Public Const LiningThickness_of_IfcWindowLiningProperties As String =
        "Thickness of the window lining as explained in the figure above."

    Public Const LiningToPanelOffsetX_of_IfcDoorLiningProperties As String =
        "Offset between the lining and the window panel measured along the x-axis of the local placement."

    Public Const LiningToPanelOffsetX_of_IfcWindowLiningProperties As String =
        "Offset between the lining and the window panel measured along the x-axis of the local placement."

    Public Const LiningToPanelOffsetY_of_IfcDoorLiningProperties As String =
        "Offset between the lining and the door panel measured along the y-axis of the local placement."

    Public Const LiningToPanelOffsetY_of_IfcWindowLiningProperties As String =
        "Offset between the lining and the window panel measured along the y-axis of the local placement."

    ''' <summary>
    ''' ListPositions states a 1-based position. A caller that keeps zero-based positions must add 1
    ''' before presenting a position in this sense.
    ''' </summary>
    Public Const ListPositions_of_IfcReference As String =
        "Optionally identifies an instance within a collection according to position starting at 1."

    ''' <summary>
    ''' ListValues has three entities, and the two time-series entries share one text. Values of
    ''' IfcIrregularTimeSeries and IfcRegularTimeSeries, in the V/W block, describe the collections
    ''' these entries live in.
    ''' </summary>
    Public Const ListValues_of_IfcIrregularTimeSeriesValue As String = "A list of time-series values."
    Public Const ListValues_of_IfcPropertyListValue As String = "List of property values."
    Public Const ListValues_of_IfcTimeSeriesValue As String = "A list of time-series values."
    Public Const Literal_of_IfcTextLiteral As String = "The text literal to be presented."
    ''' <summary>
    ''' LoadedBy and HasResults of IfcStructuralAnalysisModel, together with LoadGroupFor and
    ''' SourceOfResultGroup of IfcStructuralLoadGroup, describe both directions between models, load
    ''' groups and results. ResultForLoadGroup and ResultGroupFor are the result-group side.
    ''' </summary>
    Public Const LoadedBy_of_IfcStructuralAnalysisModel As String =
        "References to all load groups to be analyzed."

    Public Const LoadGroupFor_of_IfcStructuralLoadGroup As String =
        "Analysis models in which this load group is used."

    Public Const LocalOrigin_of_IfcCartesianTransformationOperator As String =
        "The required translation, specified as a cartesian point."

    ''' <summary>
    ''' Location has five entities. Three of them describe resource locators "provided as URI, URN
    ''' or URL", the external-reference entry speaks of electronic access, and the placement entry
    ''' is geometric. The name is shared across those unrelated meanings.
    ''' </summary>
    Public Const Location_of_IfcClassification As String =
        "Resource identifier or locator, provided as URI, URN or URL, of the classification."

    Public Const Location_of_IfcDocumentInformation As String =
        "Resource identifier or locator, provided as URI, URN or URL, of the document information for online references."

    Public Const Location_of_IfcExternalReference As String =
        "Location, where the external source (classification, document or library) can be accessed by electronic means."

    Public Const Location_of_IfcLibraryInformation As String =
        "Resource identifier or locator, provided as URI, URN or URL, of the library information for online references."

    Public Const Location_of_IfcPlacement As String =
        "The geometric position of a reference point, such as the center of a circle, of the item to be located."

    Public Const Locations_of_IfcStructuralLoadConfiguration As String =
        "Locations of the load samples or result samples, given within the local coordinate system defined by the instance which uses this resource object."

    Public Const LogicalAggregator_of_IfcObjective As String =
        "Enumeration that identifies the logical type of aggregation for the benchmark metrics."

    ''' <summary>
    ''' LongDescription has seven entities. The two type entries start "An long description", while
    ''' the others vary. LongName follows with seven more, which all end with "used for informal
    ''' purposes" except the context entry.
    ''' </summary>
    Public Const LongDescription_of_IfcActionRequest As String = "Detailed description of the request."
    Public Const LongDescription_of_IfcPermit As String = "Detailed description of the permit."
    Public Const LongDescription_of_IfcProcess As String = "An extended description or narrative that may be provided."
    Public Const LongDescription_of_IfcProjectOrder As String =
        "A detailed description of the project order describing the work to be completed."

    Public Const LongDescription_of_IfcResource As String =
        "A detailed description of the resource (e.g. the skillset for a labor resource)."

    Public Const LongDescription_of_IfcTypeProcess As String = "An long description, or text, describing the activity in detail."

    Public Const LongDescription_of_IfcTypeResource As String =
        "An long description, or text, describing the resource in detail."

    ''' <summary>
    ''' The three LongitudinalBar* entries for IfcReinforcingMesh hold only "Deprecated." Each is
    ''' followed by the IfcReinforcingMeshType entry with the full text. MeshLength, MeshWidth and
    ''' the TransverseBar* entries repeat this pairing.
    ''' </summary>
    Public Const LongitudinalBarCrossSectionArea_of_IfcReinforcingMesh As String = "Deprecated."

    Public Const LongitudinalBarCrossSectionArea_of_IfcReinforcingMeshType As String =
        "The effective cross-section area of the longitudinal bars of the mesh."

    Public Const LongitudinalBarNominalDiameter_of_IfcReinforcingMesh As String = "Deprecated."

    Public Const LongitudinalBarNominalDiameter_of_IfcReinforcingMeshType As String =
        "The nominal diameter denoting the cross-section size of the longitudinal bars."

    Public Const LongitudinalBarSpacing_of_IfcReinforcingMesh As String = "Deprecated."

    Public Const LongitudinalBarSpacing_of_IfcReinforcingMeshType As String =
        "The spacing between the longitudinal bars."

    Public Const LongitudinalEndPosition_of_IfcSectionReinforcementProperties As String =
        "The end position in longitudinal direction for the section reinforcement properties."

    Public Const LongitudinalStartPosition_of_IfcSectionReinforcementProperties As String =
        "The start position in longitudinal direction for the section reinforcement properties."

    Public Const LongName_of_IfcBuildingSystem As String = "Long name for a building system, used for informal purposes."
    Public Const LongName_of_IfcContext As String = "Long name for the context as used for reference purposes."
    Public Const LongName_of_IfcDistributionSystem As String =
        "Long name for a distribution system, used for informal purposes."

    Public Const LongName_of_IfcSpaceType As String = "Long name for a space type, used for informal purposes."
    Public Const LongName_of_IfcSpatialElement As String =
        "Long name for a spatial structure element, used for informal purposes."

    Public Const LongName_of_IfcSpatialZoneType As String = "Long name for a spatial zone type, used for informal purposes."
    Public Const LongName_of_IfcZone As String = "Long name for a zone, used for informal purposes."
    Public Const LoopVertex_of_IfcVertexLoop As String = "The vertex which defines the entire loop."
    Public Const LowerBoundValue_of_IfcPropertyBoundedValue As String =
        "Lower bound value for the interval defining the property value."

    ''' <summary>
    ''' LuminousFlux describes the goniometric light source. LuminousIntensity, MainPlaneAngle and
    ''' SecondaryPlaneAngle describe IfcLightDistributionData, the angle-value data. These sort by
    ''' name, not by entity.
    ''' </summary>
    Public Const LuminousFlux_of_IfcLightSourceGoniometric As String =
        "Luminous flux is a photometric measure of radiant flux, i.e. the volume of light emitted from a light source."

    Public Const LuminousIntensity_of_IfcLightDistributionData As String =
        "The luminous intensity distribution measure for this pair of main and secondary plane angles according to the light distribution curve chosen."

    Public Const LuminousIntensityExponent_of_IfcDimensionalExponents As String =
        "The power of the luminous intensity base quantity."

    Public Const Magnitude_of_IfcVector As String = "The magnitude of the vector."

    Public Const MainPlaneAngle_of_IfcLightDistributionData As String =
        "The main plane angle (A, B or C angles, according to the light distribution curve chosen)."

    ''' <summary>
    ''' MappedRepresentation, MappingOrigin, MapUsage and HasShapeAspects describe
    ''' IfcRepresentationMap, and MappingSource and MappingTarget describe IfcMappedItem. MappedTo
    ''' between them belongs to three texture and colour map entities.
    ''' </summary>
    Public Const MappedRepresentation_of_IfcRepresentationMap As String =
        "A representation that is mapped to at least one mapped item."

    Public Const MappedTo_of_IfcIndexedColourMap As String =
        "Reference to the IfcTessellatedFaceSet to which it applies the colours and alpha channel."

    Public Const MappedTo_of_IfcIndexedTextureMap As String =
        "Reference to the IfcTessellatedFaceSet to which it applies the texture map."

    Public Const MappedTo_of_IfcTextureMap As String =
        "The face that defines the corresponding list of points along the bounding poly loop of the face outer bound."

    Public Const MappingOrigin_of_IfcRepresentationMap As String =
        "An axis2 placement that defines the position about which the mapped representation is mapped."

    Public Const MappingSource_of_IfcMappedItem As String = "A representation map that is the source of the mapped item."

    Public Const MappingTarget_of_IfcMappedItem As String =
        "A representation item that is the target onto which the mapping source is mapped."

    ''' <summary>
    ''' MapProjection, MapUnit and MapZone of IfcProjectedCRS are interleaved with Maps and MapUsage
    ''' of other entities. The comparison puts "mapp" before "maps" before "mapu" before "mapz".
    ''' </summary>
    Public Const MapProjection_of_IfcProjectedCRS As String =
        "Name by which the map projection is identified."
    Public Const Maps_of_IfcTextureCoordinate As String =
        "Reference to the one (or many in case of multi textures with identity transformation to geometric surfaces) subtype(s) of IfcSurfaceTexture that are mapped to a geometric surface by the texture coordinate transformation."
    Public Const MapUnit_of_IfcProjectedCRS As String =
        "Unit of the coordinate axes composing the map coordinate system."
    Public Const MapUsage_of_IfcRepresentationMap As String = ""
    Public Const MapZone_of_IfcProjectedCRS As String =
        "Name by which the map zone, relating to the MapProjection, is identified."
    Public Const MassExponent_of_IfcDimensionalExponents As String =
        "The power of the mass base quantity."

    ''' <summary>
    ''' MasterRepresentation, BasisCurve and SenseAgreement describe IfcTrimmedCurve, together with
    ''' the four Trim* entries under T. Those Trim* names hold an extra underscore inside their
    ''' attribute part.
    ''' </summary>
    Public Const MasterRepresentation_of_IfcTrimmedCurve As String =
        "Where both parameter and point are present at either end of the curve this indicates the preferred form."

    Public Const Material_of_IfcMaterialConstituent As String =
        "Reference to the material from which the constituent is constructed."

    Public Const Material_of_IfcMaterialLayer As String =
        "Optional reference to the material from which the layer is constructed."

    Public Const Material_of_IfcMaterialProfile As String =
        "Optional reference to the material from which the profile is constructed."

    Public Const Material_of_IfcMaterialProperties As String =
        "Reference to the material definition to which the set of properties is assigned."

    Public Const MaterialClassifications_of_IfcMaterialClassificationRelationship As String =
        "The material classifications identifying the type of material."

    Public Const MaterialConstituents_of_IfcMaterialConstituentSet As String =
        "Identification of the constituents from which the material constituent set is composed."

    ''' <summary>
    ''' "&amp;rsquo;" in this literal is stored as those seven characters. VB string literals do not
    ''' decode HTML entities, so the text only shows an apostrophe if the consumer decodes it as
    ''' HTML.
    ''' </summary>
    Public Const MaterialLayers_of_IfcMaterialLayerSet As String =
        "Identification of the IfcMaterialLayer&rsquo;s from which the IfcMaterialLayerSet is composed."

    Public Const MaterialProfiles_of_IfcMaterialProfileSet As String =
        "Identification of the profiles from which the material profile set is composed."

    ''' <summary>
    ''' Materials of IfcMaterialList has no companion entries for that entity here. MaterialLayers,
    ''' MaterialProfiles and MaterialConstituents describe the set entities that list their parts.
    ''' </summary>
    Public Const Materials_of_IfcMaterialList As String = "Materials used in a composition of substances."
    ''' <summary>
    ''' MeshLength and MeshWidth for IfcReinforcingMesh hold only the "Deprecated." marker, and each
    ''' is followed by the type-level entry with the real description.
    ''' </summary>
    Public Const MeshLength_of_IfcReinforcingMesh As String = "Deprecated."

    Public Const MeshLength_of_IfcReinforcingMeshType As String =
        "The overall length of the mesh measured in its longitudinal direction."

    Public Const MeshWidth_of_IfcReinforcingMesh As String = "Deprecated."
    Public Const MeshWidth_of_IfcReinforcingMeshType As String = "The overall width of the mesh measured in its transversal direction."

    Public Const MessagingIDs_of_IfcTelecomAddress As String =
        "IDs or addresses for any other means of telecommunication, for example instant messaging, voice-over-IP, or file transfer protocols."

    Public Const MethodOfMeasurement_of_IfcElementQuantity As String =
        "Name of the method of measurement used to calculate the element quantity."

    Public Const MiddleNames_of_IfcPerson As String =
        "Additional names given to a person that enable their identification apart from others who may have the same or similar family and given names."

    Public Const MinCurvatureRadius_of_IfcTendon As String =
        "The smallest curvature radius calculated on the whole effective length of the tendon where the tension properties are still valid."

    Public Const Mode_of_IfcSurfaceTexture As String =
        "The Mode attribute is provided to control the appearance of a multi textures."

    Public Const Mode_of_IfcTextureCoordinateGenerator As String =
        "The Mode attribute describes the algorithm used to compute texture coordinates."

    ''' <summary>
    ''' ModelOrDraughting is described for the curve, fill-area and text styles with one shared
    ''' sentence. The fill-area identifier spells "or" in lower case. VB treats it as the same
    ''' attribute name for ordering and lookup, so it stays between the curve and text entries.
    ''' </summary>
    Public Const ModelOrDraughting_of_IfcCurveStyle As String =
        "Indication whether the length measures provided for the presentation style are model based, or draughting based."

    Public Const ModelorDraughting_of_IfcFillAreaStyle As String =
        "Indication whether the length measures provided for the presentation style are model based, or draughting based."

    Public Const ModelOrDraughting_of_IfcTextStyle As String =
        "Indication whether the length measures provided for the presentation style are model based, or draughting based."

    Public Const MomentX_of_IfcStructuralLoadSingleForce As String = "Moment about the x-axis."
    Public Const MomentY_of_IfcStructuralLoadSingleForce As String = "Moment about the y-axis."
    Public Const MomentZ_of_IfcStructuralLoadSingleForce As String = "Moment about the z-axis."
    Public Const MonthComponent_of_IfcRecurrencePattern As String = "The position of the specified month in a year."

    ''' <summary>
    ''' MullionThickness and TransomThickness of IfcWindowLiningProperties describe the two
    ''' separator kinds. The door lining has only a TransomThickness, and its text ties it to
    ''' TransomOffset being set.
    ''' </summary>
    Public Const MullionThickness_of_IfcWindowLiningProperties As String =
        "Thickness of the mullion (vertical separator of window panels within a window), measured parallel to the window elevation plane."

    ''' <summary>
    ''' Name has the most entities of any attribute name except PredefinedType, running from
    ''' IfcAppliedValue to IfcTimeSeries. Several say "Optionally defines a name" and others give a
    ''' plain definition. The optional nature, where present, is stated only in text.
    ''' </summary>
    Public Const Name_of_IfcAppliedValue As String = "A name or additional clarification given to a cost value."
    Public Const Name_of_IfcApproval As String = "A human readable name given to an approval."
    Public Const Name_of_IfcBoundaryCondition As String = "Optionally defines a name for this boundary condition."
    Public Const Name_of_IfcClassification As String =
        "The name or label by which the classification used is normally known."

    Public Const Name_of_IfcColourSpecification As String =
        "Optional name given to a particular colour specification in addition to the colour components (like the RGB values)."

    Public Const Name_of_IfcConstraint As String = "A human-readable name to be used for the constraint."

    Public Const Name_of_IfcContextDependentUnit As String =
        "The word, or group of words, by which the context dependent unit is referred to."

    Public Const Name_of_IfcConversionBasedUnit As String =
        "The word, or group of words, by which the conversion based unit is referred to."

    Public Const Name_of_IfcCoordinateReferenceSystem As String = "Name by which the coordinate reference system is identified."
    Public Const Name_of_IfcCurveStyleFont As String = "Name that may be assigned with the curve font."
    Public Const Name_of_IfcCurveStyleFontAndScaling As String =
        "Name that may be assigned with the scaling of a curve font."

    Public Const Name_of_IfcDocumentInformation As String = "File name or document name assigned by owner."
    Public Const Name_of_IfcExtendedProperties As String = "The name given to the set of properties."
    Public Const Name_of_IfcExternalReference As String = "Optional name to further specify the reference."
    Public Const Name_of_IfcLibraryInformation As String =
        "The name which is used to identify the library."

    Public Const Name_of_IfcLightSource As String = "The name given to the light source in presentation."
    Public Const Name_of_IfcMaterial As String = "Name of the material."

    Public Const Name_of_IfcMaterialConstituent As String =
        "The name by which the material constituent is known."

    Public Const Name_of_IfcMaterialConstituentSet As String = "The name by which the constituent set is known."

    Public Const Name_of_IfcMaterialLayer As String = "The name by which the material layer is known."

    Public Const Name_of_IfcMaterialProfile As String = "The name by which the material profile is known."

    Public Const Name_of_IfcMaterialProfileSet As String = "The name by which the material profile set is known."

    Public Const Name_of_IfcOrganization As String =
        "The word, or group of words, by which the organization is referred to."

    Public Const Name_of_IfcPhysicalQuantity As String = "Name of the element quantity or measure."
    Public Const Name_of_IfcPreDefinedItem As String = "The string by which the pre defined item is identified."
    Public Const Name_of_IfcPresentationLayerAssignment As String = "Name of the layer."
    Public Const Name_of_IfcPresentationStyle As String = "Name of the presentation style."

    Public Const Name_of_IfcProductRepresentation As String =
        "The word or group of words by which the product representation is known."

    Public Const Name_of_IfcProperty As String = "Name for this property."
    Public Const Name_of_IfcPropertyEnumeration As String = "Name of this enumeration."
    Public Const Name_of_IfcResourceLevelRelationship As String = "A name used to identify or qualify the relationship."
    Public Const Name_of_IfcRoot As String = "Optional name for use by the participating software systems or users."
    Public Const Name_of_IfcSchedulingTime As String = "Optional name for the time definition."

    Public Const Name_of_IfcShapeAspect As String =
        "The word or group of words by which the shape aspect is known."

    Public Const Name_of_IfcSIUnit As String = "The word, or group of words, by which the SI unit is referred to."
    Public Const Name_of_IfcStructuralConnectionCondition As String = "Optionally defines a name for this connection condition."
    Public Const Name_of_IfcStructuralLoad As String = "Optionally defines a name for this load."
    Public Const Name_of_IfcStyledItem As String =
        "The word, or group of words, by which the styled item is referred to."

    Public Const Name_of_IfcTable As String = ""

    Public Const Name_of_IfcTableColumn As String =
        "The Name is a human-readable caption for the table column."

    Public Const Name_of_IfcTimeSeries As String = "An unique name for the time series."
    ''' <summary>
    ''' Ne of IfcEdgeLoop and NSegments of IfcCompositeCurve both describe counts of list elements.
    ''' As a worked case, a loop built from four edges has an Ne of 4. Nothing here counts anything.
    ''' </summary>
    Public Const Ne_of_IfcEdgeLoop As String = "The number of elements in the edge list."
    Public Const Nests_of_IfcObjectDefinition As String = "References to the decomposition relationship being a nesting."

    ''' <summary>
    ''' NominalBarDiameter of IfcReinforcementBarProperties sorts before NominalDiameter, and
    ''' NominalDiameter is listed for six entities. The IfcReinforcingBar entry in that run holds
    ''' only "Deprecated.".
    ''' </summary>
    Public Const NominalBarDiameter_of_IfcReinforcementBarProperties As String =
        "The nominal diameter defining the cross-section size of the reinforcing bar."

    Public Const NominalDiameter_of_IfcMechanicalFastener As String =
        "The nominal diameter describing the cross-section size of the fastener type."

    Public Const NominalDiameter_of_IfcMechanicalFastenerType As String =
        "The nominal diameter describing the cross-section size of the fastener type."

    Public Const NominalDiameter_of_IfcReinforcingBar As String = "Deprecated."

    Public Const NominalDiameter_of_IfcReinforcingBarType As String =
        "The nominal diameter defining the cross-section size of the reinforcing bar."

    Public Const NominalDiameter_of_IfcTendon As String =
        "The nominal diameter defining the cross-section size of the tendon."

    Public Const NominalDiameter_of_IfcTendonType As String =
        "The nominal diameter defining the cross-section size of the prestressed part of the tendon."

    Public Const NominalLength_of_IfcMechanicalFastener As String =
        "The nominal length describing the longitudinal dimensions of the fastener type."

    Public Const NominalLength_of_IfcMechanicalFastenerType As String =
        "The nominal length describing the longitudinal dimensions of the fastener type."

    Public Const NominalValue_of_IfcPropertySingleValue As String = "Value and measure type of this property."

    ''' <summary>
    ''' NormalIndex of IfcTriangulatedFaceSet describes a two-level list of triangles with three
    ''' normals each. As a worked case, two triangles give two inner lists of three indices, six
    ''' indices in all, each pointing into Normals_of_IfcTessellatedFaceSet.
    ''' </summary>
    Public Const NormalIndex_of_IfcTriangulatedFaceSet As String =
        "Two-dimensional list, where the first dimension represents the triangle (from 1 to N) and the second dimension the indices to three normals (from 1 to 3) corresponding to the vertices."

    Public Const Normals_of_IfcTessellatedFaceSet As String =
        "An ordered list of directions used by the normal index defined at the subtypes of IfcTessellatedFaceSet."

    Public Const Northings_of_IfcMapConversion As String = "Specifies the location along the northing of the coordinate system of the target map coordinate reference system."
    Public Const NSegments_of_IfcCompositeCurve As String = "The number of component curves."

    ''' <summary>
    ''' NumberOfCellsInRow, NumberOfDataRows and NumberOfHeadings describe IfcTable.
    ''' NumberOfDataRows is stated as total rows minus heading rows; as a worked case, 10 rows with
    ''' 2 headings give 8 data rows. The table class itself does not appear in this file.
    ''' </summary>
    Public Const NumberOfCellsInRow_of_IfcTable As String =
        "The number of cells in each row, this complies to the number of columns in a table."

    Public Const NumberOfDataRows_of_IfcTable As String =
        "The number of rows in a table that contains data, i.e. total number of rows minus number of heading rows in table."

    Public Const NumberOfHeadings_of_IfcTable As String = "The number of headings in a table."
    ''' <summary>
    ''' NumberOfRisers and NumberOfTreads of IfcStairFlight sit between the table counts and the
    ''' triangle count. RiserHeight and TreadLength of the same entity are under R and T.
    ''' </summary>
    Public Const NumberOfRisers_of_IfcStairFlight As String = "Number of the risers included in the stair flight"
    Public Const NumberOfTreads_of_IfcStairFlight As String =
        "Number of treads included in the stair flight."

    ''' <summary>
    ''' NumberOfTriangles is described as derived. With the CoordIndex layout above, a CoordIndex of
    ''' 12 inner lists means 12 triangles. This class only holds the sentence.
    ''' </summary>
    Public Const NumberOfTriangles_of_IfcTriangulatedFaceSet As String =
        "Derived number of triangles used for this triangulation."

    Public Const ObjectiveQualifier_of_IfcObjective As String =
        "Enumeration that qualifies the type of objective constraint."

    ''' <summary>
    ''' ObjectPlacement of IfcProduct names three kinds of placement in its text. PlacementRelTo and
    ''' RelativePlacement of IfcLocalPlacement, and PlacementLocation and PlacementRefDirection of
    ''' IfcGridPlacement, describe two of those kinds.
    ''' </summary>
    Public Const ObjectPlacement_of_IfcProduct As String =
        "Placement of the product in space, the placement can either be absolute (relative to the world coordinate system), relative (relative to the object placement of another product), or constraint (e.g. relative to grid axes)."

    Public Const ObjectType_of_IfcContext As String =
        "The object type denotes a particular type that indicates the object further."

    Public Const ObjectType_of_IfcObject As String =
        "The type denotes a particular type that indicates the object further."

    Public Const Occurrences_of_IfcRecurrencePattern As String =
        "Defines the number of occurrences of this pattern, e.g. a weekly event might be defined to occur 5 times before it stops."

    ''' <summary>
    ''' OffsetDirection and OffsetValues of IfcMaterialLayerWithOffsets sit apart from each other,
    ''' with OffsetDistances and OffsetFromReferenceLine between them. OffsetValues of
    ''' IfcMaterialProfileWithOffsets directly follows the layer entry.
    ''' </summary>
    Public Const OffsetDirection_of_IfcMaterialLayerWithOffsets As String =
        "Orientation of the offset; shall be perpendicular to the parent layer set direction."

    Public Const OffsetDistances_of_IfcVirtualGridIntersection As String = "Offset distances to the grid axes."
    Public Const OffsetFromReferenceLine_of_IfcMaterialLayerSetUsage As String =
        "Offset of the material layer set base line (MlsBase) from reference geometry (line or plane) of element."

    Public Const OffsetValues_of_IfcMaterialLayerWithOffsets As String =
        "The numerical value of layer offset, in the direction of the axis assigned by the attribute OffsetDirection."

    Public Const OffsetValues_of_IfcMaterialProfileWithOffsets As String =
        "The numerical value of profile offset, in the direction of the axis direction - always AXIS1 that is, the axis along the extrusion path."

    ''' <summary>
    ''' OfOrganization and OfPerson of IfcAddress sort before OfProductRepresentation and
    ''' OfShapeAspect. The "Of" attribute names begin with upper-case O, so they are not mistaken
    ''' for the "_of_" separator when a name is split.
    ''' </summary>
    Public Const OfOrganization_of_IfcAddress As String =
        "The inverse relationship to Organization to whom address is associated."

    Public Const OfPerson_of_IfcAddress As String = "The inverse relationship to Person to whom address is associated."

    Public Const OfProductRepresentation_of_IfcRepresentation As String =
        "Reference to the product representations to which this individual representation applies."

    Public Const OfShapeAspect_of_IfcShapeModel As String =
        "Reference to the shape aspect, for which it is the shape representation."

    Public Const Opacity_of_IfcIndexedColourMap As String =
        "The the opacity value, that applies equaly to all faces of the tessellated face set."

    Public Const OperatesOn_of_IfcProcess As String =
        "Set of relationships to other objects, e.g. products, processes, controls, resources or actors, that are operated on by the process."

    Public Const OperatesOn_of_IfcTypeProcess As String =
        "Set of relationships to other objects, e.g. products, processes, controls, resources or actors that are operated on by the process type."

    ''' <summary>
    ''' OperationType has six entities. The door and door-type texts are identical, and the style
    ''' entries are shorter. PartitioningType of the window entities, under P, plays the comparable
    ''' role for windows.
    ''' </summary>
    Public Const OperationType_of_IfcDoor As String =
        "Type defining the general layout and operation of the door type in terms of the partitioning of panels and panel operations."

    Public Const OperationType_of_IfcDoorStyle As String =
        "Type defining the general layout and operation of the door style."

    Public Const OperationType_of_IfcDoorType As String =
        "Type defining the general layout and operation of the door type in terms of the partitioning of panels and panel operations."

    Public Const OperationType_of_IfcPermeableCoveringProperties As String =
        "Types of permeable covering operations."

    Public Const OperationType_of_IfcWindowPanelProperties As String = "Types of window panel operations."

    Public Const OperationType_of_IfcWindowStyle As String =
        "Type defining the general layout and operation of the window style."

    Public Const Operator_of_IfcBooleanResult As String =
        "The Boolean operator used in the operation to create the result."

    Public Const Operator_of_IfcDerivedProfileDef As String =
        "Transformation operator applied to the parent profile."

    Public Const Operator_of_IfcMirroredProfileDef As String = ""

    ''' <summary>
    ''' Orientation has five entities, including two light sources with quoted-definition prefixes
    ''' and the Boolean of IfcOrientedEdge. The name covers flags, directions and geometry depending
    ''' on the entity.
    ''' </summary>
    Public Const Orientation_of_IfcFaceBound As String =
        "This indicated whether (TRUE) or not (FALSE) the loop has the same sense when used to bound the face as when first defined."

    Public Const Orientation_of_IfcLightSourceDirectional As String =
        "Definition from ISO/CD 10303-46:1992: This direction is the direction of the light source."

    Public Const Orientation_of_IfcLightSourceSpot As String =
        "Definition from ISO/CD 10303-46:1992: This is the direction of the axis of the cone of the light source specified in the coordinate space of the representation being projected."

    Public Const Orientation_of_IfcOrientedEdge As String =
        "BOOLEAN, If TRUE the topological orientation as used coincides with the orientation from start vertex to end vertex of the edge element."

    Public Const Orientation_of_IfcVector As String = "The direction of the vector."

    Public Const OrientationOf2DPlane_of_IfcStructuralAnalysisModel As String =
        "If the selected model type (PredefinedType) describes a 2D system, the orientation defines the analysis plane (P[1], P[2]) and the normal to the analysis plane (P[3])."

    ''' <summary>
    ''' OriginalValue of IfcAsset and IfcInventory pairs with CurrentValue of the same two entities
    ''' under C. DepreciatedValue and TotalReplacementCost are further IfcAsset value entries.
    ''' </summary>
    Public Const OriginalValue_of_IfcAsset As String = "The cost value of the asset at the time of purchase."
    Public Const OriginalValue_of_IfcInventory As String =
        "An estimate of the original cost value of the inventory."

    Public Const OrthogonalHeight_of_IfcMapConversion As String = "Orthogonal height relativ to the vertical datum specified."
    Public Const Outer_of_IfcManifoldSolidBrep As String =
        "A closed shell defining the exterior boundary of the solid."

    Public Const OuterBoundary_of_IfcAnnotationFillArea As String =
        "A closed curve that defines the outer boundary of the fill area."

    Public Const OuterBoundary_of_IfcCurveBoundedPlane As String = "The outer boundary of the surface."

    Public Const OuterCurve_of_IfcArbitraryClosedProfileDef As String =
        "Bounded curve, defining the outer boundaries of the arbitrary profile."

    Public Const OuterFilletRadius_of_IfcRectangleHollowProfileDef As String = "Outer corner radius."

    ''' <summary>
    ''' OverallDepth and OverallWidth of the profile definitions describe extents along the y and x
    ''' axes. OverallHeight and OverallWidth of IfcDoor and IfcWindow describe bounding-box
    ''' dimensions in Z and X. The shared attribute names carry unrelated geometric meanings.
    ''' </summary>
    Public Const OverallDepth_of_IfcAsymmetricIShapeProfileDef As String =
        "Total extent of the depth, defined parallel to the y axis of the position coordinate system."

    Public Const OverallDepth_of_IfcIShapeProfileDef As String =
        "Total extent of the depth, defined parallel to the y axis of the position coordinate system."

    Public Const OverallHeight_of_IfcDoor As String =
        "Overall measure of the height, it reflects the Z Dimension of a bounding box, enclosing the body of the door opening."

    Public Const OverallHeight_of_IfcWindow As String =
        "Overall measure of the height, it reflects the Z Dimension of a bounding box, enclosing the window opening."

    Public Const OverallWidth_of_IfcDoor As String =
        "Overall measure of the width, it reflects the X Dimension of a bounding box, enclosing the body of the door opening."

    Public Const OverallWidth_of_IfcIShapeProfileDef As String =
        "Total extent of the width, defined parallel to the x axis of the position coordinate system."

    Public Const OverallWidth_of_IfcWindow As String =
        "Overall measure of the width, it reflects the X Dimension of a bounding box, enclosing the window opening."

    Public Const Owner_of_IfcAsset As String = "The name of the person or organization that 'owns' the asset."

    ''' <summary>
    ''' OwnerHistory of IfcRoot carries a "NOTE:" inside its literal. The note is part of the value
    ''' and is shown wherever the description is shown.
    ''' </summary>
    Public Const OwnerHistory_of_IfcRoot As String =
        "Assignment of the information about the current ownership of that object, including owning actor, application, local identification and information captured about the recent changes of the object, NOTE: only the last modification in stored - either as addition, deletion or modification."

    Public Const OwningApplication_of_IfcOwnerHistory As String =
        "Direct reference to the application which currently 'owns' this object on behalf of the owning user of the application."

    Public Const OwningUser_of_IfcOwnerHistory As String =
        "Direct reference to the end user who currently 'owns' this object."

    ''' <summary>
    ''' P of IfcAxis2Placement2D and of IfcAxis2Placement3D uses the bracketed 1-based index form.
    ''' The 2D text names only P[1], while the 3D text names P[1] to P[3].
    ''' </summary>
    Public Const P_of_IfcAxis2Placement2D As String = "P[1]: The normalized direction of the placement X Axis."

    Public Const P_of_IfcAxis2Placement3D As String =
        "The normalized directions of the placement X Axis (P[1]) and the placement Y Axis (P[2]) and the placement Z Axis (P[3])."

    Public Const PagerNumber_of_IfcTelecomAddress As String =
        "The pager number at which paging messages may be received."

    ''' <summary>
    ''' PanelDepth, PanelOperation, PanelPosition and PanelWidth of IfcDoorPanelProperties sort
    ''' together, with the PanelPosition entries for the permeable covering and window panel in
    ''' between. PanelWidth is given as a ratio; as a worked case, 0.5 means half the clear opening
    ''' width.
    ''' </summary>
    Public Const PanelDepth_of_IfcDoorPanelProperties As String =
        "Depth of the door panel, measured perpendicular to the plane of the door leaf."

    Public Const PanelOperation_of_IfcDoorPanelProperties As String =
        "The PanelOperation defines the way of operation of that panel."

    Public Const PanelPosition_of_IfcDoorPanelProperties As String = "Position of this panel within the door."
    Public Const PanelPosition_of_IfcPermeableCoveringProperties As String =
        "Position of this permeable covering panel within the overall window or door type."

    Public Const PanelPosition_of_IfcWindowPanelProperties As String = "Position of this panel within the overall window style."

    Public Const PanelWidth_of_IfcDoorPanelProperties As String =
        "Width of this panel, given as ratio relative to the total clear opening width of the door."

    ''' <summary>
    ''' Parameter is described for IfcSurfaceTexture and IfcTextureCoordinateGenerator. Mode of both
    ''' entities, under M, is the companion attribute.
    ''' </summary>
    Public Const Parameter_of_IfcSurfaceTexture As String =
        "The Parameter attribute is provided to control the appearance of a multi textures."

    Public Const Parameter_of_IfcTextureCoordinateGenerator As String =
        "The parameters used as arguments by the function as specified by Mode."

    ''' <summary>
    ''' ParameterTakesPrecedence has one identical sentence for the door style, door type, window
    ''' style and window type. The four constants must be edited together if that sentence changes.
    ''' </summary>
    Public Const ParameterTakesPrecedence_of_IfcDoorStyle As String =
        "The Boolean value reflects, whether the parameter given in the attached lining and panel properties exactly define the geometry (TRUE), or whether the attached style shape take precedence (FALSE)."

    Public Const ParameterTakesPrecedence_of_IfcDoorType As String =
        "The Boolean value reflects, whether the parameter given in the attached lining and panel properties exactly define the geometry (TRUE), or whether the attached style shape take precedence (FALSE)."

    Public Const ParameterTakesPrecedence_of_IfcWindowStyle As String =
        "The Boolean value reflects, whether the parameter given in the attached lining and panel properties exactly define the geometry (TRUE), or whether the attached style shape take precedence (FALSE)."

    Public Const ParameterTakesPrecedence_of_IfcWindowType As String =
        "The Boolean value reflects, whether the parameter given in the attached lining and panel properties exactly define the geometry (TRUE), or whether the attached style shape take precedence (FALSE)."

    Public Const ParamLength_of_IfcReparametrisedCompositeCurveSegment As String = ""

    ''' <summary>
    ''' ParentBoundary, ParentContext, ParentCurve, ParentEdge and ParentProfile sort by the word
    ''' after "Parent". Each belongs to a different entity, so the prefix does not group related
    ''' concepts.
    ''' </summary>
    Public Const ParentBoundary_of_IfcRelSpaceBoundary1stLevel As String =
        "Reference to the host, or parent, space boundary within which this inner boundary is defined."

    Public Const ParentContext_of_IfcGeometricRepresentationSubContext As String =
        "Parent context from which the sub context derives its world coordinate system, precision, space coordinate dimension and true north."

    Public Const ParentCurve_of_IfcCompositeCurveSegment As String =
        "The bounded curve which defines the geometry of the segment."

    Public Const ParentEdge_of_IfcSubedge As String = "The Edge, or Subedge, which contains the Subedge."

    Public Const ParentProfile_of_IfcDerivedProfileDef As String =
        "The parent profile provides the origin of the transformation."

    Public Const PartitioningType_of_IfcWindow As String =
        "Type defining the general layout of the window in terms of the partitioning of panels."

    Public Const PartitioningType_of_IfcWindowType As String =
        "Type defining the general layout of the window type in terms of the partitioning of panels."

    ''' <summary>
    ''' The PartOf* names describe where an item is contained: in a complex quantity, a complex
    ''' property, a property set or its templates, or a product definition shape. PartOfComplex
    ''' sorts before PartOfComplexTemplate, and PartOfPset before PartOfPsetTemplate.
    ''' </summary>
    Public Const PartOfComplex_of_IfcPhysicalQuantity As String =
        "Reference to a physical complex quantity in which the physical quantity may be contained."

    Public Const PartOfComplex_of_IfcProperty As String =
        "Reference to the IfcComplexProperty in which the IfcProperty is contained."

    Public Const PartOfComplexTemplate_of_IfcPropertyTemplate As String =
        "Reference to a complex property templates."

    Public Const PartOfProductDefinitionShape_of_IfcShapeAspect As String =
        "Reference to the IfcProductDefinitionShape or the IfcRepresentationMap of which this shape is an aspect."

    Public Const PartOfPset_of_IfcProperty As String =
        "Reference to the IfcPropertySet by which the IfcProperty is referenced."

    Public Const PartOfPsetTemplate_of_IfcPropertyTemplate As String =
        "Reference to the IfcPropertySetTemplate that defines the scope for the IfcPropertyTemplate."

    ''' <summary>
    ''' PartOfU, PartOfV and PartOfW of IfcGridAxis refer to UAxes, VAxes and WAxes of IfcGrid.
    ''' UAxes is under U, while VAxes and WAxes are in the V/W block, where VAxes is placed after
    ''' WarpingStiffness.
    ''' </summary>
    Public Const PartOfU_of_IfcGridAxis As String = "If provided, the IfcGridAxis is part of the UAxes of IfcGrid."
    Public Const PartOfV_of_IfcGridAxis As String = "If provided, the IfcGridAxis is part of the VAxes of IfcGrid."
    Public Const PartOfW_of_IfcGridAxis As String = "If provided, the IfcGridAxis is part of the WAxes of IfcGrid."
    Public Const Path_of_IfcTextLiteral As String = "The writing direction of the text literal."

    Public Const PatternList_of_IfcCurveStyleFont As String =
        "A list of curve font pattern entities, that contains the simple patterns used for drawing curves."

    Public Const PatternStart_of_IfcFillAreaStyleHatching As String =
        "A distance along the reference hatch line which is the start point for the curve style font pattern of the reference hatch line."

    Public Const Phase_of_IfcContext As String = "Current project phase, or life-cycle phase of this project."

    Public Const PhysicalOrVirtualBoundary_of_IfcRelSpaceBoundary As String =
        "Defines, whether the Space Boundary is physical (Physical) or virtual (Virtual)."

    ''' <summary>
    ''' Pixel of IfcPixelTexture describes per-pixel values with 1 to 4 components, matching
    ''' ColourComponents of the same entity. As a worked case, a 2-by-3 texture holds 6 pixel
    ''' values. Nothing here stores or checks them.
    ''' </summary>
    Public Const Pixel_of_IfcPixelTexture As String =
        "Flat list of hexadecimal values, each describing one pixel by 1, 2, 3, or 4 components."

    Public Const Placement_of_IfcPlanarBox As String =
        "The IfcAxis2Placement positions a local coordinate system for the definition of the rectangle."

    Public Const Placement_of_IfcTextLiteral As String =
        "An IfcAxis2Placement that determines the placement and orientation of the presented string."

    Public Const PlacementLocation_of_IfcGridPlacement As String =
        "Placement of the object coordinate system defined by the intersection of two grid axes."

    Public Const PlacementRefDirection_of_IfcGridPlacement As String =
        "Reference to either an explicit direction, or a second grid axis intersection, which defines the orientation of the grid placement."

    Public Const PlacementRelTo_of_IfcLocalPlacement As String =
        "Reference to Object that provides the relative placement by its local coordinate system."

    Public Const PlacesObject_of_IfcObjectPlacement As String =
        "The IfcObjectPlacement shall be used to provide a placement and an object coordinate system for instances of IfcProduct."

    Public Const PlanarForceX_of_IfcStructuralLoadPlanarForce As String = "Planar force value in x-direction."
    Public Const PlanarForceY_of_IfcStructuralLoadPlanarForce As String = "Planar force value in y-direction."
    Public Const PlanarForceZ_of_IfcStructuralLoadPlanarForce As String = "Planar force value in z-direction."
    Public Const Pnt_of_IfcLine As String = "The location of the IfcLine."

    Public Const PointOfReferenceHatchLine_of_IfcFillAreaStyleHatching As String =
        "A Cartesian point which defines the offset of the reference hatch line from the origin of the (virtual) hatching coordinate system."

    Public Const PointOnRelatedElement_of_IfcConnectionPointGeometry As String =
        "Point at which connected objects are aligned at the related element, given in the LCS of the related element."

    Public Const PointOnRelatingElement_of_IfcConnectionPointGeometry As String =
        "Point at which the connected object is aligned at the relating element, given in the LCS of the relating element."

    ''' <summary>
    ''' PointParameter, PointParameterU and PointParameterV sort together. The curve entry has one
    ''' parameter and the surface entries have two, matching the BasisCurve and BasisSurface entries
    ''' of the same entities.
    ''' </summary>
    Public Const PointParameter_of_IfcPointOnCurve As String = "The parameter value of the point location."
    Public Const PointParameterU_of_IfcPointOnSurface As String = "The first parameter value of the point location."
    Public Const PointParameterV_of_IfcPointOnSurface As String = "The second parameter value of the point location."

    Public Const Points_of_IfcIndexedPolyCurve As String =
        "A list of points, provided by a point list of either two, or three dimensions, that is used to define the poly curve."

    Public Const Points_of_IfcPolyline As String = "The points defining the polyline."
    Public Const Polygon_of_IfcPolyLoop As String = "List of points defining the loop."

    Public Const PolygonalBoundary_of_IfcPolygonalBoundedHalfSpace As String =
        "Two-dimensional polyline bounded curve, defined in the xy plane of the position coordinate system."

    ''' <summary>
    ''' Position has ten entities. Eight are placements or coordinate systems, while the
    ''' recurrence-pattern entry is an ordinal position in time and the goniometric light entry is a
    ''' location. The geometric and scheduling meanings share the name.
    ''' </summary>
    Public Const Position_of_IfcConic As String = "The location and orientation of the conic."
    Public Const Position_of_IfcCsgPrimitive3D As String =
        "The placement coordinate system to which the parameters of each individual CSG primitive apply."

    Public Const Position_of_IfcElementarySurface As String = "The position and orientation of the surface."
    Public Const Position_of_IfcLightSourceGoniometric As String = "The position of the light source."

    Public Const Position_of_IfcLightSourcePositional As String =
        "Definition from ISO/CD 10303-46:1992: The Cartesian point indicates the position of the light source."

    Public Const Position_of_IfcParameterizedProfileDef As String =
        "Position coordinate system of the parameterized profile definition."

    Public Const Position_of_IfcPolygonalBoundedHalfSpace As String =
        "Definition of the position coordinate system for the bounding polyline and the base surface."

    Public Const Position_of_IfcRecurrencePattern As String =
        "The position of the specified component, e.g. the 3rd (position=3) Tuesday (weekday component) in a month."

    Public Const Position_of_IfcSweptAreaSolid As String =
        "Position coordinate system for the resulting swept solid of the sweeping operation."

    Public Const Position_of_IfcSweptSurface As String =
        "Position coordinate system for the swept surface, provided by a profile definition within the XY plane of the Position coordinates."

    Public Const PostalBox_of_IfcPostalAddress As String =
        "An address that is implied by an identifiable mail drop."

    Public Const PostalCode_of_IfcPostalAddress As String = "The code that is used by the country's postal service."

    ''' <summary>
    ''' Precision, like CoordinateSpaceDimension, TrueNorth and WorldCoordinateSystem, has a context
    ''' entry with a description and a sub-context entry right after it.
    ''' ParentContext_of_IfcGeometricRepresentationSubContext, under P, lists these four as taken
    ''' from the parent.
    ''' </summary>
    Public Const Precision_of_IfcGeometricRepresentationContext As String =
        "Value of the model precision for geometric models."

    Public Const Precision_of_IfcGeometricRepresentationSubContext As String = ""

    ''' <summary>
    ''' PredefinedType is the longest run in the class, running from IfcActionRequest to
    ''' IfcWorkSchedule. For most element kinds an occurrence entry is followed directly by its Type
    ''' entry, because "IfcX" sorts just before "IfcXType".
    ''' </summary>
    Public Const PredefinedType_of_IfcActionRequest As String =
        "Identifies the predefined type of sources through which a request can be made."

    Public Const PredefinedType_of_IfcActuator As String = ""

    Public Const PredefinedType_of_IfcActuatorType As String =
        "Identifies the predefined types of actuator from which the type required may be set."

    Public Const PredefinedType_of_IfcAirTerminal As String = ""
    Public Const PredefinedType_of_IfcAirTerminalBox As String = ""
    Public Const PredefinedType_of_IfcAirTerminalBoxType As String = "The air terminal box type."
    Public Const PredefinedType_of_IfcAirTerminalType As String = ""
    Public Const PredefinedType_of_IfcAirToAirHeatRecovery As String = ""

    Public Const PredefinedType_of_IfcAirToAirHeatRecoveryType As String =
        "Defines the type of air to air heat recovery device."

    Public Const PredefinedType_of_IfcAlarm As String = ""

    Public Const PredefinedType_of_IfcAlarmType As String =
        "Identifies the predefined types of alarm from which the type required may be set."

    Public Const PredefinedType_of_IfcAudioVisualAppliance As String = ""

    Public Const PredefinedType_of_IfcAudioVisualApplianceType As String =
        "Identifies the predefined types of audio-visual appliance from which the type required may be set."

    Public Const PredefinedType_of_IfcBeam As String =
        "Predefined generic type for a beam that is specified in an enumeration."

    Public Const PredefinedType_of_IfcBeamType As String =
        "Identifies the predefined types of a beam element from which the type required may be set."

    Public Const PredefinedType_of_IfcBoiler As String = ""
    Public Const PredefinedType_of_IfcBoilerType As String = "Defines types of boilers."
    ''' <summary>
    ''' Several PredefinedType texts end without a full stop and some Type texts match their
    ''' occurrence texts word for word. Each is an independent literal, so matching occurrence and
    ''' type wording has to be maintained by hand.
    ''' </summary>
    Public Const PredefinedType_of_IfcBuildingElementPart As String = "Subtype of building element part"
    Public Const PredefinedType_of_IfcBuildingElementPartType As String = "Subtype of building element part"
    Public Const PredefinedType_of_IfcBuildingElementProxy As String = ""

    Public Const PredefinedType_of_IfcBuildingElementProxyType As String =
        "Predefined types to define the particular type of an building element proxy."

    Public Const PredefinedType_of_IfcBuildingSystem As String = "Predefined types of distribution systems."
    Public Const PredefinedType_of_IfcBurner As String = ""
    Public Const PredefinedType_of_IfcBurnerType As String = ""
    Public Const PredefinedType_of_IfcCableCarrierFitting As String =
        "Identifies the predefined types of cable carrier fitting from which the type required may be set."

    Public Const PredefinedType_of_IfcCableCarrierFittingType As String =
        "Identifies the predefined types of cable carrier fitting from which the type required may be set."

    Public Const PredefinedType_of_IfcCableCarrierSegment As String =
        "Identifies the predefined types of cable carrier segment from which the type required may be set."

    Public Const PredefinedType_of_IfcCableCarrierSegmentType As String =
        "Identifies the predefined types of cable carrier segment from which the type required may be set."

    Public Const PredefinedType_of_IfcCableFitting As String =
        "Identifies the predefined types of cable fitting from which the type required may be set."

    Public Const PredefinedType_of_IfcCableFittingType As String =
        "Identifies the predefined types of cable fitting from which the type required may be set."

    Public Const PredefinedType_of_IfcCableSegment As String =
        "Identifies the predefined types of cable segment from which the type required may be set."

    Public Const PredefinedType_of_IfcCableSegmentType As String =
        "Identifies the predefined types of cable segment from which the type required may be set."

    Public Const PredefinedType_of_IfcChiller As String = ""

    Public Const PredefinedType_of_IfcChillerType As String =
        "Defines the typical types of chillers (e.g., air-cooled, water-cooled, etc."

    Public Const PredefinedType_of_IfcChimney As String =
        "Predefined generic type for a chimney that is specified in an enumeration."

    Public Const PredefinedType_of_IfcChimneyType As String =
        "Identifies the predefined types of a chimney element from which the type required may be set."

    Public Const PredefinedType_of_IfcCoil As String = ""

    Public Const PredefinedType_of_IfcCoilType As String =
        "Defines typical types of coils (e.g., Cooling, Heating, etc."

    Public Const PredefinedType_of_IfcColumn As String =
        "Predefined generic type for a column that is specified in an enumeration."

    Public Const PredefinedType_of_IfcColumnType As String =
        "Identifies the predefined types of a column element from which the type required may be set."

    Public Const PredefinedType_of_IfcCommunicationsAppliance As String = ""

    Public Const PredefinedType_of_IfcCommunicationsApplianceType As String =
        "Identifies the predefined types of communications appliance from which the type required may be set."

    Public Const PredefinedType_of_IfcCompressor As String = ""

    Public Const PredefinedType_of_IfcCompressorType As String =
        "Defines the type of compressor (e.g., hermetic, reciprocating, etc."

    Public Const PredefinedType_of_IfcCondenser As String = ""
    Public Const PredefinedType_of_IfcCondenserType As String = "Defines the type of condenser."
    ''' <summary>
    ''' The construction resource entries give the occurrence and type the same sentence, as do the
    ''' crew, labour and subcontract resources further down. Type-level entries elsewhere in this
    ''' run often use different wording from their occurrence entries.
    ''' </summary>
    Public Const PredefinedType_of_IfcConstructionEquipmentResource As String = "Defines types of construction equipment resources."
    Public Const PredefinedType_of_IfcConstructionEquipmentResourceType As String = "Defines types of construction equipment resources."
    Public Const PredefinedType_of_IfcConstructionMaterialResource As String = "Defines types of construction material resources."
    Public Const PredefinedType_of_IfcConstructionMaterialResourceType As String = "Defines types of construction material resources."
    Public Const PredefinedType_of_IfcConstructionProductResource As String = "Defines types of construction product resources."
    Public Const PredefinedType_of_IfcConstructionProductResourceType As String = "Defines types of construction product resources."
    Public Const PredefinedType_of_IfcController As String = ""
    Public Const PredefinedType_of_IfcControllerType As String = "Identifies the predefined types of controller from which the type required may be set."
    Public Const PredefinedType_of_IfcCooledBeam As String = ""
    Public Const PredefinedType_of_IfcCooledBeamType As String = "Defines the type of cooled beam."
    Public Const PredefinedType_of_IfcCoolingTower As String = ""
    ''' <summary>
    ''' From here the PredefinedType entries are written on single lines regardless of length. This
    ''' layout choice does not change the values or how callers see them.
    ''' </summary>
    Public Const PredefinedType_of_IfcCoolingTowerType As String = "Defines the typical types of cooling towers (e.g., OpenTower, ClosedTower, CrossFlow, etc."
    Public Const PredefinedType_of_IfcCostItem As String = "Predefined generic type for a cost item that is specified in an enumeration."
    Public Const PredefinedType_of_IfcCostSchedule As String = "Predefined generic type for a cost schedule that is specified in an enumeration."
    Public Const PredefinedType_of_IfcCovering As String = "Predefined types to define the particular type of the covering."
    Public Const PredefinedType_of_IfcCoveringType As String = "Predefined types to define the particular type of the covering."
    Public Const PredefinedType_of_IfcCrewResource As String = "Defines types of crew resources."
    Public Const PredefinedType_of_IfcCrewResourceType As String = "Defines types of crew resources."
    Public Const PredefinedType_of_IfcCurtainWall As String = "Predefined generic type for a curtain wall that is specified in an enumeration."
    Public Const PredefinedType_of_IfcCurtainWallType As String = "Identifies the predefined types of a curtain wall element from which the type required may be set."
    Public Const PredefinedType_of_IfcDamper As String = ""
    Public Const PredefinedType_of_IfcDamperType As String = "Type of damper."
    Public Const PredefinedType_of_IfcDiscreteAccessory As String = "Subtype of discrete accessory."
    Public Const PredefinedType_of_IfcDiscreteAccessoryType As String = "Subtype of discrete accessory"
    Public Const PredefinedType_of_IfcDistributionChamberElement As String = ""
    Public Const PredefinedType_of_IfcDistributionChamberElementType As String = "Predefined types of distribution chambers."
    Public Const PredefinedType_of_IfcDistributionPort As String = ""
    Public Const PredefinedType_of_IfcDistributionSystem As String = "Predefined types of distribution systems."
    Public Const PredefinedType_of_IfcDoor As String = "Predefined generic type for a door that is specified in an enumeration."
    Public Const PredefinedType_of_IfcDoorType As String = "Identifies the predefined types of a door element from which the type required may be set."
    Public Const PredefinedType_of_IfcDuctFitting As String = ""
    Public Const PredefinedType_of_IfcDuctFittingType As String = "The type of duct fitting."
    Public Const PredefinedType_of_IfcDuctSegment As String = ""
    Public Const PredefinedType_of_IfcDuctSegmentType As String = "The type of duct segment."
    Public Const PredefinedType_of_IfcDuctSilencer As String = ""
    Public Const PredefinedType_of_IfcDuctSilencerType As String = "The type of duct silencer."
    Public Const PredefinedType_of_IfcElectricAppliance As String = ""
    Public Const PredefinedType_of_IfcElectricApplianceType As String = "Identifies the predefined types of electrical appliance from which the type required may be set."
    Public Const PredefinedType_of_IfcElectricDistributionBoard As String = ""
    Public Const PredefinedType_of_IfcElectricDistributionBoardType As String = "Identifies the predefined types of electric distribution type from which the type required may be set."
    Public Const PredefinedType_of_IfcElectricFlowStorageDevice As String = ""
    Public Const PredefinedType_of_IfcElectricFlowStorageDeviceType As String = "Identifies the predefined types of electric flow storage devices from which the type required may be set."
    Public Const PredefinedType_of_IfcElectricGenerator As String = ""
    Public Const PredefinedType_of_IfcElectricGeneratorType As String = "Identifies the predefined types of electric generators from which the type required may be set."
    Public Const PredefinedType_of_IfcElectricMotor As String = ""
    Public Const PredefinedType_of_IfcElectricMotorType As String = "Identifies the predefined types of electric motor from which the type required may be set."
    Public Const PredefinedType_of_IfcElectricTimeControl As String = ""
    Public Const PredefinedType_of_IfcElectricTimeControlType As String = "Identifies the predefined types of electrical time control from which the type required may be set."
    Public Const PredefinedType_of_IfcElementAssembly As String = "Predefined generic types for a element assembly that are specified in an enumeration."
    ''' <summary>
    ''' PredefinedType_of_IfcElementAssemblyType mentions a "transport element" in its text, the
    ''' same sentence used for IfcTransportElementType further down. The value is stored exactly as
    ''' written.
    ''' </summary>
    Public Const PredefinedType_of_IfcElementAssemblyType As String = "Predefined types to define the particular type of the transport element."
    Public Const PredefinedType_of_IfcEngine As String = ""
    Public Const PredefinedType_of_IfcEngineType As String = ""
    Public Const PredefinedType_of_IfcEvaporativeCooler As String = ""
    Public Const PredefinedType_of_IfcEvaporativeCoolerType As String = "Defines the type of evaporative cooler."
    Public Const PredefinedType_of_IfcEvaporator As String = ""
    Public Const PredefinedType_of_IfcEvaporatorType As String = "Defines the type of evaporator."
    Public Const PredefinedType_of_IfcEvent As String = "Identifies the predefined types of an event from which the type required may be set."
    Public Const PredefinedType_of_IfcEventType As String = "Identifies the predefined types of an event from which the type required may be set."
    Public Const PredefinedType_of_IfcExternalSpatialElement As String = "Predefined generic types for an external spatial element that are specified in an enumeration."
    Public Const PredefinedType_of_IfcFan As String = ""
    Public Const PredefinedType_of_IfcFanType As String = "Defines the type of fan typically used in building services."
    Public Const PredefinedType_of_IfcFastener As String = "Subtype of fastener"
    Public Const PredefinedType_of_IfcFastenerType As String = "Subtype of fastener"
    Public Const PredefinedType_of_IfcFilter As String = ""
    Public Const PredefinedType_of_IfcFilterType As String = "The type of air filter."
    Public Const PredefinedType_of_IfcFireSuppressionTerminal As String = ""
    Public Const PredefinedType_of_IfcFireSuppressionTerminalType As String = "Identifies the predefined types of fire suppression terminal from which the type required may be set."
    Public Const PredefinedType_of_IfcFlowInstrument As String = ""
    Public Const PredefinedType_of_IfcFlowInstrumentType As String = "Identifies the predefined types of flow instrument from which the type required may be set."
    Public Const PredefinedType_of_IfcFlowMeter As String = ""
    Public Const PredefinedType_of_IfcFlowMeterType As String = "Defines the type of flow meter."
    Public Const PredefinedType_of_IfcFooting As String = "The generic type of the footing."
    Public Const PredefinedType_of_IfcFootingType As String = "Subtype of footing."
    Public Const PredefinedType_of_IfcFurniture As String = ""
    Public Const PredefinedType_of_IfcFurnitureType As String = ""
    Public Const PredefinedType_of_IfcGeographicElement As String = "Predefined generic types for a geographic element that are specified in an enumeration."
    Public Const PredefinedType_of_IfcGeographicElementType As String = "Predefined types to define the particular type of the geographic element."
    Public Const PredefinedType_of_IfcGrid As String = "Predefined types to define the particular type of the grid."
    Public Const PredefinedType_of_IfcHeatExchanger As String = ""
    Public Const PredefinedType_of_IfcHeatExchangerType As String = "Defines the basic types of heat exchanger (e.g., plate, shell and tube, etc."
    Public Const PredefinedType_of_IfcHumidifier As String = ""
    Public Const PredefinedType_of_IfcHumidifierType As String = "Defines the type of humidifier."
    Public Const PredefinedType_of_IfcInterceptor As String = ""
    Public Const PredefinedType_of_IfcInterceptorType As String = ""
    Public Const PredefinedType_of_IfcInventory As String = "A list of the types of inventories from which that required may be selected."
    Public Const PredefinedType_of_IfcJunctionBox As String = ""
    Public Const PredefinedType_of_IfcJunctionBoxType As String = "Identifies the predefined types of junction boxes from which the type required may be set."
    Public Const PredefinedType_of_IfcLaborResource As String = "Defines types of labour resources."
    Public Const PredefinedType_of_IfcLaborResourceType As String = "Defines types of labour resources."
    Public Const PredefinedType_of_IfcLamp As String = ""
    Public Const PredefinedType_of_IfcLampType As String = "Identifies the predefined types of lamp from which the type required may be set."
    Public Const PredefinedType_of_IfcLightFixture As String = ""
    Public Const PredefinedType_of_IfcLightFixtureType As String = "Identifies the predefined types of light fixture from which the type required may be set."
    Public Const PredefinedType_of_IfcMechanicalFastener As String = "Subtype of mechanical fastener"
    Public Const PredefinedType_of_IfcMechanicalFastenerType As String = "Subtype of mechanical fastener"
    Public Const PredefinedType_of_IfcMedicalDevice As String = ""
    Public Const PredefinedType_of_IfcMedicalDeviceType As String = ""
    Public Const PredefinedType_of_IfcMember As String = "Predefined generic type for a member that is specified in an enumeration."
    Public Const PredefinedType_of_IfcMemberType As String = "Identifies the predefined types of a linear structural member element from which the type required may be set."
    Public Const PredefinedType_of_IfcMotorConnection As String = ""
    Public Const PredefinedType_of_IfcMotorConnectionType As String = "Identifies the predefined types of motor connection from which the type required may be set."
    ''' <summary>
    ''' IfcOccupant, IfcOpeningElement, IfcPerformanceHistory and IfcPermit have PredefinedType
    ''' entries with no Type counterpart. Those entity kinds appear here only in occurrence form.
    ''' </summary>
    Public Const PredefinedType_of_IfcOccupant As String = "Predefined occupant types from which that required may be set."
    Public Const PredefinedType_of_IfcOpeningElement As String = "Predefined generic type for an opening that is specified in an enumeration."
    Public Const PredefinedType_of_IfcOutlet As String = ""
    Public Const PredefinedType_of_IfcOutletType As String = "Identifies the predefined types of outlet from which the type required may be set."
    Public Const PredefinedType_of_IfcPerformanceHistory As String = "Predefined generic type for a performace history that is specified in an enumeration."
    Public Const PredefinedType_of_IfcPermit As String = "Identifies the predefined types of permit that can be granted."
    Public Const PredefinedType_of_IfcPile As String = "The predefined generic type of the pile according to function."
    Public Const PredefinedType_of_IfcPileType As String = "Subtype of pile."
    Public Const PredefinedType_of_IfcPipeFitting As String = ""
    Public Const PredefinedType_of_IfcPipeFittingType As String = "The type of pipe fitting."
    Public Const PredefinedType_of_IfcPipeSegment As String = ""
    Public Const PredefinedType_of_IfcPipeSegmentType As String = "The type of pipe segment."
    Public Const PredefinedType_of_IfcPlate As String = "Predefined generic type for a plate that is specified in an enumeration."
    Public Const PredefinedType_of_IfcPlateType As String = "Identifies the predefined types of a planar member element from which the type required may be set."
    Public Const PredefinedType_of_IfcProcedure As String = "Identifies the predefined types of a procedure from which the type required may be set."
    Public Const PredefinedType_of_IfcProcedureType As String = "Identifies the predefined types of a procedure from which the type required may be set."
    Public Const PredefinedType_of_IfcProjectionElement As String = "Predefined generic type for a projection element that is specified in an enumeration."
    Public Const PredefinedType_of_IfcProjectOrder As String = "Predefined generic type for a project order that is specified in an enumeration."
    Public Const PredefinedType_of_IfcProtectiveDevice As String = ""
    Public Const PredefinedType_of_IfcProtectiveDeviceTrippingUnit As String = ""
    Public Const PredefinedType_of_IfcProtectiveDeviceTrippingUnitType As String = "Identifies the predefined types of protective device tripping unit types from which the type required may be set."
    Public Const PredefinedType_of_IfcProtectiveDeviceType As String = "Identifies the predefined types of protective device from which the type required may be set."
    Public Const PredefinedType_of_IfcPump As String = ""
    Public Const PredefinedType_of_IfcPumpType As String = "Defines the type of pump typically used in building services."
    Public Const PredefinedType_of_IfcRailing As String = "Predefined generic types for a railing that are specified in an enumeration."
    Public Const PredefinedType_of_IfcRailingType As String = "Identifies the predefined types of a railing element from which the type required may be set."
    Public Const PredefinedType_of_IfcRamp As String = "Predefined generic types for a ramp that are specified in an enumeration."
    Public Const PredefinedType_of_IfcRampFlight As String = "Predefined generic type for a ramp flight that is specified in an enumeration."
    Public Const PredefinedType_of_IfcRampFlightType As String = "Identifies the predefined types of a ramp flight element from which the type required may be set."
    Public Const PredefinedType_of_IfcRampType As String = "Identifies the predefined types of a ramp element from which the type required may be set."
    ''' <summary>
    ''' The reinforcement and tendon PredefinedType entries vary in form: the bar entry states a
    ''' role, while the mesh, anchor and tendon-type entries use short "Kind of" or "Subtype of"
    ''' wording. Compare PredefinedType_of_IfcReinforcingBar with
    ''' ReinforcementRole_of_IfcSectionReinforcementProperties, which uses nearly the same sentence.
    ''' </summary>
    Public Const PredefinedType_of_IfcReinforcingBar As String = "The role, purpose or usage of the bar, i.e. the kind of loads and stresses it is intended to carry."
    Public Const PredefinedType_of_IfcReinforcingBarType As String = "Subtype of reinforcing bar."
    Public Const PredefinedType_of_IfcReinforcingMesh As String = "Kind of mesh."
    Public Const PredefinedType_of_IfcReinforcingMeshType As String = "Subtype of reinforcing mesh."
    Public Const PredefinedType_of_IfcRoof As String = "Predefined generic types for a roof that are specified in an enumeration."
    Public Const PredefinedType_of_IfcRoofType As String = "Identifies the predefined types of a roof element from which the type required may be set."
    Public Const PredefinedType_of_IfcSanitaryTerminal As String = ""
    Public Const PredefinedType_of_IfcSanitaryTerminalType As String = "Identifies the predefined types of sanitary terminal from which the type required may be set."
    Public Const PredefinedType_of_IfcSensor As String = ""
    Public Const PredefinedType_of_IfcSensorType As String = "Identifies the predefined types of sensor from which the type required may be set."
    Public Const PredefinedType_of_IfcShadingDevice As String = "Predefined generic type for a shading device that is specified in an enumeration."
    Public Const PredefinedType_of_IfcShadingDeviceType As String = "Identifies the predefined types of a shading device element from which the type required may be set."
    Public Const PredefinedType_of_IfcSlab As String = "Predefined generic type for a slab that is specified in an enumeration."
    Public Const PredefinedType_of_IfcSlabType As String = "Identifies the predefined types of a slab element from which the type required may be set."
    Public Const PredefinedType_of_IfcSolarDevice As String = ""
    Public Const PredefinedType_of_IfcSolarDeviceType As String = ""
    Public Const PredefinedType_of_IfcSpace As String = "Predefined generic types for a space that are specified in an enumeration."
    Public Const PredefinedType_of_IfcSpaceHeater As String = ""
    Public Const PredefinedType_of_IfcSpaceHeaterType As String = "Enumeration of possible types of space heater (e.g., baseboard heater, convector, radiator, etc."
    Public Const PredefinedType_of_IfcSpaceType As String = "Predefined types to define the particular type of space."
    Public Const PredefinedType_of_IfcSpatialZone As String = "Predefined types to define the particular type of the spatial zone."
    Public Const PredefinedType_of_IfcSpatialZoneType As String = "Predefined types to define the particular type of the spatial zone."
    Public Const PredefinedType_of_IfcStackTerminal As String = ""
    Public Const PredefinedType_of_IfcStackTerminalType As String = "Identifies the predefined types of stack terminal from which the type required may be set."
    Public Const PredefinedType_of_IfcStair As String = "Predefined generic type for a stair that is specified in an enumeration."
    Public Const PredefinedType_of_IfcStairFlight As String = "Predefined generic type for a stair flight that is specified in an enumeration."
    Public Const PredefinedType_of_IfcStairFlightType As String = "Identifies the predefined types of a stair flight element from which the type required may be set."
    Public Const PredefinedType_of_IfcStairType As String = "Identifies the predefined types of a stair element from which the type required may be set."
    ''' <summary>
    ''' The structural PredefinedType entries cover the analysis model, curve and surface actions,
    ''' members and reactions, and load groups. The action and reaction entries share the phrase
    ''' "according to its distribution of load values".
    ''' </summary>
    Public Const PredefinedType_of_IfcStructuralAnalysisModel As String = "Defines the type of the structural analysis model."
    Public Const PredefinedType_of_IfcStructuralCurveAction As String = "Type of action according to its distribution of load values."
    Public Const PredefinedType_of_IfcStructuralCurveMember As String = "Type of member with respect to its load carrying behavior in this analysis idealization."
    Public Const PredefinedType_of_IfcStructuralCurveReaction As String = "Type of reaction according to its distribution of load values."
    Public Const PredefinedType_of_IfcStructuralLoadGroup As String = "Selects a predefined type for the load group."
    Public Const PredefinedType_of_IfcStructuralSurfaceAction As String = "Type of action according to its distribution of load values."
    Public Const PredefinedType_of_IfcStructuralSurfaceMember As String = "Type of member with respect to its load carrying behavior in this analysis idealization."
    Public Const PredefinedType_of_IfcStructuralSurfaceReaction As String = "Type of reaction according to its distribution of load values."
    Public Const PredefinedType_of_IfcSubContractResource As String = "Defines types of subcontract resources."
    Public Const PredefinedType_of_IfcSubContractResourceType As String = "Defines types of subcontract resources."
    Public Const PredefinedType_of_IfcSurfaceFeature As String = "Indicates the kind of surface feature."
    Public Const PredefinedType_of_IfcSwitchingDevice As String = ""
    Public Const PredefinedType_of_IfcSwitchingDeviceType As String = "Identifies the predefined types of switch from which the type required may be set."
    Public Const PredefinedType_of_IfcSystemFurnitureElement As String = ""
    Public Const PredefinedType_of_IfcSystemFurnitureElementType As String = ""
    Public Const PredefinedType_of_IfcTank As String = ""
    Public Const PredefinedType_of_IfcTankType As String = "Defines the type of tank."
    Public Const PredefinedType_of_IfcTask As String = "Identifies the predefined types of a task from which the type required may be set."
    Public Const PredefinedType_of_IfcTaskType As String = "Identifies the predefined types of a task type from which the type required may be set."
    Public Const PredefinedType_of_IfcTendon As String = "Predefined generic types for a tendon."
    Public Const PredefinedType_of_IfcTendonAnchor As String = "Kind of tendon anchor."
    Public Const PredefinedType_of_IfcTendonAnchorType As String = "Subtype of tendon anchor."
    Public Const PredefinedType_of_IfcTendonType As String = "Subtype of tendon."
    Public Const PredefinedType_of_IfcTransformer As String = ""
    Public Const PredefinedType_of_IfcTransformerType As String = "Identifies the predefined types of transformer from which the type required may be set."
    Public Const PredefinedType_of_IfcTransportElement As String = "Predefined generic types for a transportation element that are specified in an enumeration."
    Public Const PredefinedType_of_IfcTransportElementType As String = "Predefined types to define the particular type of the transport element."
    Public Const PredefinedType_of_IfcTubeBundle As String = ""
    Public Const PredefinedType_of_IfcTubeBundleType As String = "Defines the type of tube bundle."
    Public Const PredefinedType_of_IfcUnitaryControlElement As String = ""
    Public Const PredefinedType_of_IfcUnitaryControlElementType As String = "Identifies the predefined types of unitary control element from which the type required may be set."
    Public Const PredefinedType_of_IfcUnitaryEquipment As String = ""
    Public Const PredefinedType_of_IfcUnitaryEquipmentType As String = "The type of unitary equipment."
    ''' <summary>
    ''' PredefinedType_of_IfcWall and IfcWallType are followed by IfcValve, then IfcWasteTerminal,
    ''' IfcVibrationIsolator, IfcWindow, IfcVoidingFeature and IfcWork*. The V/W rule produces this
    ''' interleaving: with V and W counted as one letter, "IfcWal" sorts before "IfcVal"... sorts
    ''' before "IfcWas", "IfcVib", "IfcWin", "IfcVoi" and "IfcWor".
    ''' </summary>
    Public Const PredefinedType_of_IfcWall As String = "Predefined generic type for a wall that is specified in an enumeration."
    Public Const PredefinedType_of_IfcWallType As String = "Identifies the predefined types of a wall element from which the type required may be set."
    Public Const PredefinedType_of_IfcValve As String = ""
    Public Const PredefinedType_of_IfcValveType As String = "The type of valve."
    Public Const PredefinedType_of_IfcWasteTerminal As String = ""
    Public Const PredefinedType_of_IfcWasteTerminalType As String = "Identifies the predefined types of waste terminal from which the type required may be set."
    Public Const PredefinedType_of_IfcVibrationIsolator As String = ""
    Public Const PredefinedType_of_IfcVibrationIsolatorType As String = "Defines the type of vibration isolator."
    Public Const PredefinedType_of_IfcWindow As String = "Predefined generic type for a window that is specified in an enumeration."
    Public Const PredefinedType_of_IfcWindowType As String = "Identifies the predefined types of a window element from which the type required may be set."
    Public Const PredefinedType_of_IfcVoidingFeature As String = "Qualifies the feature regarding its shape and configuration relative to the voided element."
    Public Const PredefinedType_of_IfcWorkCalendar As String = "Identifies the predefined types of a work calendar from which the type required may be set."
    Public Const PredefinedType_of_IfcWorkPlan As String = "Identifies the predefined types of a work plan from which the type required may be set."
    Public Const PredefinedType_of_IfcWorkSchedule As String = "Identifies the predefined types of a work schedule from which the type required may be set."
    ''' <summary>
    ''' Prefix of IfcSIUnit and Name of IfcSIUnit describe the two parts of an SI unit name. As a
    ''' worked case of a prefix, "kilo" applied to "metre" gives a unit of 1000 metres. No unit
    ''' handling happens in this class.
    ''' </summary>
    Public Const Prefix_of_IfcSIUnit As String = "The SI Prefix for defining decimal multiples and submultiples of the unit."
    Public Const PrefixTitles_of_IfcPerson As String = "The word, or group of words, which specify the person's social and/or professional standing and appear before his/her names."

    ''' <summary>
    ''' PreStress, AnchorageSlip, CrossSectionArea, FrictionCoefficient, MinCurvatureRadius,
    ''' NominalDiameter and TensionForce of IfcTendon are spread across the alphabet. SheethDiameter
    ''' describes IfcTendonType and keeps that spelling in its identifier.
    ''' </summary>
    Public Const PreStress_of_IfcTendon As String =
        "The prestress to be applied on the tendon."

    ''' <summary>
    ''' PrimaryMeasureType, PrimaryUnit, SecondaryMeasureType and SecondaryUnit of
    ''' IfcSimplePropertyTemplate describe paired settings. AccessState, Enumerators, Expression and
    ''' TemplateType complete that entity's entries.
    ''' </summary>
    Public Const PrimaryMeasureType_of_IfcSimplePropertyTemplate As String =
        "Primary measure type assigned to the definition of the property."

    Public Const PrimaryUnit_of_IfcSimplePropertyTemplate As String =
        "Primary unit assigned to the definition of the property."

    Public Const Priority_of_IfcMaterialLayer As String =
        "The relative priority of the layer, expressed as normalised integer range [0."

    Public Const Priority_of_IfcMaterialProfile As String =
        "The relative priority of the profile, expressed as normalised integer range [0."

    Public Const Priority_of_IfcTask As String =
        "A value that indicates the relative priority of the task (in comparison to the priorities of other tasks)."

    Public Const ProcessType_of_IfcTypeProcess As String =
        "The type denotes a particular type that indicates the process further."

    ''' <summary>
    ''' ProductDefinitional of IfcShapeAspect sits between ProcessType and Profile. Description,
    ''' Name, PartOfProductDefinitionShape and ShapeRepresentations of IfcShapeAspect are elsewhere.
    ''' </summary>
    Public Const ProductDefinitional_of_IfcShapeAspect As String =
        "An indication that the shape aspect is on the physical boundary of the product definition shape."

    Public Const Profile_of_IfcMaterialProfile As String =
        "Identification of the profile for which this material profile is associating material."

    Public Const ProfileDefinition_of_IfcProfileProperties As String =
        "Profile definition which is qualified by these properties."

    ''' <summary>
    ''' ProfileName and ProfileType of IfcProfileDef sort after Profiles of IfcCompositeProfileDef,
    ''' because "profilen" and "profilet" come after "profiles" under case-insensitive comparison.
    ''' ProfileDefinition of IfcProfileProperties comes before all three.
    ''' </summary>
    Public Const ProfileName_of_IfcProfileDef As String =
        "Human-readable name of the profile, for example according to a standard profile table."

    Public Const Profiles_of_IfcCompositeProfileDef As String =
        "The profiles which are used to define the composite profile."

    Public Const ProfileType_of_IfcProfileDef As String =
        "Defines the type of geometry into which this profile definition shall be resolved, either a curve or a surface area."

    ''' <summary>
    ''' ProjectedOrTrue is described for the curve action and the surface action with parallel
    ''' texts, using "length" and "lengths" respectively. As a worked case of the distinction, a
    ''' sloped curve of true length 5 whose projection in the load direction has length 4 carries a
    ''' total of 5q or 4q for a load of q per length.
    ''' </summary>
    Public Const ProjectedOrTrue_of_IfcStructuralCurveAction As String =
        "Defines whether load values are given per true length of the curve on which they act, or per length of the projection of the curve in load direction."

    Public Const ProjectedOrTrue_of_IfcStructuralSurfaceAction As String =
        "Defines whether load values are given per true lengths of the surface on which they act, or per lengths of the projection of the surface in load direction."

    Public Const ProjectsElements_of_IfcFeatureElementAddition As String =
        "Reference to the IfcRelProjectsElement relationship that uses this IfcFeatureElementAddition to create a volume addition at an element."

    ''' <summary>
    ''' Properties and Description of IfcExtendedProperties describe that entity.
    ''' Material_of_IfcMaterialProperties and ProfileDefinition_of_IfcProfileProperties describe the
    ''' subtype links.
    ''' </summary>
    Public Const Properties_of_IfcExtendedProperties As String = "The set of properties provided for this extended property collection."

    Public Const PropertiesForConstraint_of_IfcConstraint As String =
        "Reference to the properties to which the constraint is applied."

    Public Const PropertyDependsOn_of_IfcProperty As String =
        "The relating property on which the value of the property depends."

    Public Const PropertyForDependance_of_IfcProperty As String =
        "The property on whose value that of another property depends."

    Public Const PropertyReference_of_IfcPropertyReferenceValue As String =
        "Reference to another property entity through one of the select types in the IfcObjectReferenceSelect."

    Public Const ProvidesBoundaries_of_IfcElement As String =
        "Reference to space boundaries by virtue of the objectified relationship IfcRelSpaceBoundary."

    ''' <summary>
    ''' ProxyType and Tag of IfcProxy are the only entries for that entity. Tag of IfcProxy repeats
    ''' the text of Tag of IfcElement word for word.
    ''' </summary>
    Public Const ProxyType_of_IfcProxy As String =
        "High level (and only) semantic meaning attached to the IfcProxy, defining the basic construct type behind the Proxy, e.g. Product or Process."

    Public Const Publisher_of_IfcLibraryInformation As String =
        "Information of the organization that acts as the library publisher."

    ''' <summary>
    ''' Purpose has four entities with unrelated meanings. UserDefinedPurpose_of_IfcAddress, under
    ''' U, extends the address entry beyond its enumeration.
    ''' </summary>
    Public Const Purpose_of_IfcAddress As String = "Identifies the logical location of the address."
    Public Const Purpose_of_IfcDocumentInformation As String = "Purpose for this document."
    Public Const Purpose_of_IfcStructuralLoadGroup As String = "Description of the purpose of this instance."
    Public Const Purpose_of_IfcWorkControl As String = "A description of the purpose of the work schedule."

    Public Const QuadricAttenuation_of_IfcLightSourcePositional As String =
        "This real indicates the value of the attenuation in the lighting equation that proportional to the square value of the distance from the light source."

    Public Const Qualifier_of_IfcApproval As String = "Textual description of special constraints or conditions for the approval."
    Public Const Quality_of_IfcPhysicalComplexQuantity As String =
        "Additional indication of a quality of the quantities that are grouped under this physical complex quantity."

    ''' <summary>
    ''' Quantities, MethodOfMeasurement and the Formula entries describe element quantities. As a
    ''' worked case of a quantity with a formula, an area of 12 could be recorded with the formula
    ''' "3 x 4"; this class only describes such attributes.
    ''' </summary>
    Public Const Quantities_of_IfcElementQuantity As String =
        "The individual quantities for the element, can be a set of length, area, volume, weight or count based quantities."

    Public Const QuantityInProcess_of_IfcRelAssignsToProcess As String =
        "Quantity of the object specific for the operation by this process."

    ''' <summary>
    ''' Radius has seven entities. Only the IfcCircle text states that the radius must be greater
    ''' than zero, and the semi-axis entries of IfcEllipse carry a similar "shall be positive" rule.
    ''' Nothing in this class checks those conditions.
    ''' </summary>
    Public Const Radius_of_IfcCircle As String = "The radius of the circle, which shall be greater than zero."
    Public Const Radius_of_IfcCircleProfileDef As String = "The radius of the circle."
    Public Const Radius_of_IfcCylindricalSurface As String = "The radius of the cylindrical surface."

    Public Const Radius_of_IfcLightSourcePositional As String =
        "The maximum distance from the light source for a surface still to be illuminated."

    Public Const Radius_of_IfcRightCircularCylinder As String = "The radius of the cylinder."
    Public Const Radius_of_IfcSphere As String = "The radius of the sphere."
    Public Const Radius_of_IfcSweptDiskSolid As String = "The Radius of the circular disk to be swept along the directrix."

    ''' <summary>
    ''' RasterCode and RasterFormat of IfcBlobTexture describe binary image content and its format
    ''' name. URLReference of IfcImageTexture and Pixel of IfcPixelTexture describe the two other
    ''' ways a texture is supplied.
    ''' </summary>
    Public Const RasterCode_of_IfcBlobTexture As String =
        "Blob, given as a single binary, to capture the texture within one popular file (compression) format."

    Public Const RasterFormat_of_IfcBlobTexture As String = "The format of the RasterCode often using a compression."

    Public Const RateDateTime_of_IfcCurrencyRelationship As String =
        "The date and time at which an exchange rate applies."

    Public Const RateSource_of_IfcCurrencyRelationship As String = "The source from which an exchange rate is obtained."

    ''' <summary>
    ''' RealizingElement of IfcRelConnectsPorts is singular and RealizingElements of
    ''' IfcRelConnectsWithRealizingElements is plural. The two attribute parts differ only by the
    ''' trailing "s", so each must be referenced exactly.
    ''' </summary>
    Public Const RealizingElement_of_IfcRelConnectsPorts As String =
        "Defines the element that realizes a port connection relationship."

    Public Const RealizingElements_of_IfcRelConnectsWithRealizingElements As String =
        "Defines the elements that realize a connection relationship."

    Public Const Recurrence_of_IfcTaskTimeRecurring As String = ""

    Public Const RecurrencePattern_of_IfcWorkTime As String =
        "Recurrence pattern that defines a time period, which, if given, is valid within the time period defined by IfcWorkTime."

    ''' <summary>
    ''' RecurrenceType of IfcRecurrencePattern, with DayComponent, Interval, MonthComponent,
    ''' Occurrences, Position, TimePeriods and WeekdayComponent, covers that pattern entity. As a
    ''' worked case of Occurrences, a weekly pattern with Occurrences 5 ends after its fifth
    ''' repetition.
    ''' </summary>
    Public Const RecurrenceType_of_IfcRecurrencePattern As String =
        "Defines the recurrence type that gives meaning to the used attributes and decides about possible attribute combinations, i.e. what attributes are needed to fully describe the pattern type."

    Public Const Red_of_IfcColourRgb As String = "The intensity of the red colour component."

    ''' <summary>
    ''' RefDirection has three entities. The two placement entries describe the local X axis, while
    ''' the offset-curve entry describes an offset direction. RefElevation, RefLatitude and
    ''' RefLongitude of IfcSite follow under similar prefixes.
    ''' </summary>
    Public Const RefDirection_of_IfcAxis2Placement2D As String =
        "The direction used to determine the direction of the local X axis."

    Public Const RefDirection_of_IfcAxis2Placement3D As String =
        "The direction used to determine the direction of the local X Axis."

    Public Const RefDirection_of_IfcOffsetCurve3D As String =
        "The direction used to define the direction of the offset curve 3d from the basis curve."

    Public Const RefElevation_of_IfcSite As String = "Datum elevation relative to sea level."
    Public Const ReferenceCurve_of_IfcPcurve As String = ""

    ''' <summary>
    ''' ReferencedBy has a product and a product-type entry whose texts differ only in the closing
    ''' noun. ReferencedByPlacements, ReferencedDocument, ReferencedInStructures, ReferencedLibrary
    ''' and ReferencedSource follow by prefix.
    ''' </summary>
    Public Const ReferencedBy_of_IfcProduct As String =
        "Reference to the IfcRelAssignsToProduct relationship, by which other products, processes, controls, resources or actors (as subtypes of IfcObjectDefinition) can be related to this product."

    Public Const ReferencedBy_of_IfcTypeProduct As String =
        "Reference to the IfcRelAssignsToProduct relationship, by which other products, processes, controls, resources or actors (as subtypes of IfcObjectDefinition) can be related to this product type."

    Public Const ReferencedByPlacements_of_IfcObjectPlacement As String =
        "Placements that are given relative to this placement of an object."

    Public Const ReferencedDocument_of_IfcDocumentReference As String = "The document that is referenced."

    Public Const ReferencedInStructures_of_IfcElement As String =
        "Reference relationship to the spatial structure element, to which the element is additionally associated."

    Public Const ReferencedLibrary_of_IfcLibraryReference As String = "The library information that is being referenced."
    Public Const ReferencedSource_of_IfcClassificationReference As String =
        "The classification system or source that is referenced."

    ''' <summary>
    ''' ReferenceExtent has a layer-set usage and a profile-set usage entry, and the two texts
    ''' differ only in the usage type name. The remaining Reference* names belong to unrelated
    ''' entities.
    ''' </summary>
    Public Const ReferenceExtent_of_IfcMaterialLayerSetUsage As String =
        "Extent of the extrusion of the elements body shape representation to which the IfcMaterialLayerSetUsage applies."

    Public Const ReferenceExtent_of_IfcMaterialProfileSetUsage As String =
        "Extent of the extrusion of the elements body shape representation to which the IfcMaterialProfileSetUsage applies."

    Public Const ReferencePath_of_IfcMetric As String = "Optional path to an attribute to be constrained on associated objects."

    Public Const ReferencePath_of_IfcTableColumn As String =
        "The ReferencePath indicates a relative path to the object and attribute for which data within this column is to be applied."

    Public Const ReferencesElements_of_IfcSpatialElement As String =
        "Set of spatial reference relationships, that holds those elements, which are referenced, but not contained, within this element of the project spatial structure."

    Public Const ReferenceSurface_of_IfcSurfaceCurveSweptAreaSolid As String =
        "The surface containing the Directrix."

    Public Const ReferenceTokens_of_IfcClassification As String =
        "The delimiter tokens that are used to mark the boundaries of individual facets (substrings) in a classification reference."

    Public Const RefLatitude_of_IfcSite As String =
        "World Latitude at reference point (most likely defined in legal description)."

    ''' <summary>
    ''' ReflectanceColour, DiffuseReflectionColour, DiffuseTransmissionColour and TransmissionColour
    ''' describe IfcSurfaceStyleLighting. The rendering entity has a parallel set with "can be given
    ''' as either a colour or a scalar factor" wording.
    ''' </summary>
    Public Const ReflectanceColour_of_IfcSurfaceStyleLighting As String =
        "A coefficient that determines the extent that the light falling onto a surface is fully or partially reflected."

    Public Const ReflectanceMethod_of_IfcSurfaceStyleRendering As String =
        "Identifies the predefined types of reflectance method from which the method required may be set."

    Public Const ReflectionColour_of_IfcSurfaceStyleRendering As String =
        "The reflection (or mirror) part of the reflectance equation can be given as either a colour or a scalar factor."

    Public Const RefLongitude_of_IfcSite As String =
        "World Longitude at reference point (most likely defined in legal description)."

    Public Const RefractionIndex_of_IfcSurfaceStyleRefraction As String =
        "The index of refraction for all wave lengths of light."

    Public Const Region_of_IfcPostalAddress As String = "The name of a region."

    Public Const ReinforcementRole_of_IfcSectionReinforcementProperties As String =
        "The role, purpose or usage of the reinforcement, i.e. the kind of loads and stresses it is intended to carry, defined for the section reinforcement properties."

    Public Const ReinforcementSectionDefinitions_of_IfcReinforcementDefinitionProperties As String =
        "The list of section reinforcement properties attached to the reinforcement definition properties."

    ''' <summary>
    ''' The Related* run lists the dependent side of each relationship. Relationships with both ends
    ''' described here have a matching Relating* entry further down, for example RelatedElement and
    ''' RelatingElement of IfcRelConnectsElements.
    ''' </summary>
    Public Const RelatedApprovals_of_IfcApprovalRelationship As String =
        "The approvals that are related to another (relating) approval."

    Public Const RelatedBuildingElement_of_IfcRelFillsElement As String =
        "Reference to building element that occupies fully or partially the associated opening."

    Public Const RelatedBuildingElement_of_IfcRelSpaceBoundary As String =
        "Reference to Building Element, that defines the Space Boundaries."

    Public Const RelatedBuildings_of_IfcRelServicesBuildings As String =
        "Spatial structure elements (including site, building, storeys) that are serviced by the system."

    Public Const RelatedConnectionType_of_IfcRelConnectsPathElements As String =
        "Indication of the connection type in relation to the path of the RelatingObject."

    Public Const RelatedControlElements_of_IfcRelFlowControlElements As String =
        "References control elements which may be used to impart control on the Distribution Element."

    Public Const RelatedCoverings_of_IfcRelCoversBldgElements As String =
        "Relationship to the set of coverings that are assigned to this element."

    Public Const RelatedCoverings_of_IfcRelCoversSpaces As String =
        "Relationship to the set of coverings covering that cover surfaces of this space."

    Public Const RelatedDefinitions_of_IfcRelDeclares As String =
        "Set of object or property definitions that are assigned to a context and to which the unit and representation context definitions of that context apply."

    Public Const RelatedDocuments_of_IfcDocumentInformationRelationship As String =
        "The document that acts as the child, referenced or replacing document in a relationship."

    Public Const RelatedElement_of_IfcRelConnectsElements As String =
        "Reference to a subtype of IfcElement that is connected by the connection relationship in the role of RelatedElement."

    Public Const RelatedElement_of_IfcRelConnectsPortToElement As String =
        "Reference to an IfcDistributionElement that has ports assigned."

    Public Const RelatedElement_of_IfcRelInterferesElements As String =
        "Reference to a subtype of IfcElement that is the RelatedElement in the interference relationship."

    Public Const RelatedElements_of_IfcRelContainedInSpatialStructure As String =
        "Set of products, which are contained within this level of the spatial structure hierarchy."

    Public Const RelatedElements_of_IfcRelReferencedInSpatialStructure As String =
        "Set of products, which are referenced within this level of the spatial structure hierarchy."

    Public Const RelatedFeatureElement_of_IfcRelProjectsElement As String =
        "Reference to the IfcFeatureElementAddition that defines an addition to the volume of the element, by using a Boolean addition operation."

    Public Const RelatedMaterials_of_IfcMaterialRelationship As String =
        "Reference to related materials (as constituents of composite material)."

    Public Const RelatedMonetaryUnit_of_IfcCurrencyRelationship As String =
        "The monetary unit to which an exchange results."

    ''' <summary>
    ''' RelatedObjects has seven relationship entities, in alphabetical order from IfcRelAggregates
    ''' to IfcRelNests. RelatedObjectsType of IfcRelAssigns follows, since it shares the whole
    ''' RelatedObjects prefix.
    ''' </summary>
    Public Const RelatedObjects_of_IfcRelAggregates As String =
        "The object definitions, either object occurrences or object types, that are being aggregated."

    Public Const RelatedObjects_of_IfcRelAssigns As String = "Related objects, which are assigned to a single object."

    Public Const RelatedObjects_of_IfcRelAssociates As String =
        "Set of object or property definitions to which the external references or information is associated."

    Public Const RelatedObjects_of_IfcRelDefinesByObject As String =
        "Objects being part of an object occurrence decomposition, acting as the 'reflecting parts' in the relationship."

    Public Const RelatedObjects_of_IfcRelDefinesByProperties As String =
        "Reference to the objects (or single object) to which the property definition applies."

    Public Const RelatedObjects_of_IfcRelDefinesByType As String = ""

    Public Const RelatedObjects_of_IfcRelNests As String =
        "The object definitions, either non-product object occurrences or non-product object types, that are being nestes."

    Public Const RelatedObjectsType_of_IfcRelAssigns As String = "Particular type of the assignment relationship."

    Public Const RelatedOpeningElement_of_IfcRelVoidsElement As String =
        "Reference to the feature subtraction element which defines a void in the associated element."

    Public Const RelatedOrganizations_of_IfcOrganizationRelationship As String =
        "The other, possibly dependent, organizations which are the related parts of the relationship between organizations."

    Public Const RelatedPort_of_IfcRelConnectsPorts As String =
        "Reference to the second port that is connected by the objectified relationship."

    ''' <summary>
    ''' RelatedPriorities and RelatingPriorities of IfcRelConnectsPathElements have identical text,
    ''' as do RelatedConnectionType and RelatingConnectionType. Each pair has to be corrected
    ''' together if one changes.
    ''' </summary>
    Public Const RelatedPriorities_of_IfcRelConnectsPathElements As String = "Overriding priorities at this connection."

    Public Const RelatedProcess_of_IfcRelSequence As String =
        "Reference to the process, that is the successor."

    Public Const RelatedPropertySets_of_IfcRelDefinesByTemplate As String =
        "One or many property sets or quantity sets that obtain their definitions from the single property set template."

    Public Const RelatedResourceObjects_of_IfcExternalReferenceRelationship As String =
        "Objects within the list of IfcResourceObjectSelect that can be tagged by an external reference to a dictionary, library, catalogue, classification or documentation."

    Public Const RelatedResourceObjects_of_IfcResourceApprovalRelationship As String = "Resource objects that are approved."

    Public Const RelatedResourceObjects_of_IfcResourceConstraintRelationship As String =
        "The properties to which a constraint is to be related."

    Public Const RelatedStructuralActivity_of_IfcRelConnectsStructuralActivity As String =
        "Reference to a structural activity which is acting upon the specified structural item or element."

    Public Const RelatedStructuralConnection_of_IfcRelConnectsStructuralMember As String =
        "Reference to an instance of IfcStructuralConnection (or its subclasses) which is connected to the specified structural member."

    ''' <summary>
    ''' Relates of IfcApproval and IfcOrganization sorts before RelatesTo of IfcMaterial, and both
    ''' come before the Relating* run. IsRelatedWith and IsRelatedBy, under I, are their
    ''' counterparts.
    ''' </summary>
    Public Const Relates_of_IfcApproval As String = "The set of relationships by which other approvals are related to this one."
    Public Const Relates_of_IfcOrganization As String =
        "The inverse relationship for relationship RelatingOrganization of IfcOrganizationRelationship."

    Public Const RelatesTo_of_IfcMaterial As String =
        "Reference to a material relationship indicating that this material composite has parts (or constituents)."

    ''' <summary>
    ''' The Relating* run gives the governing side of each relationship, from RelatingActor to
    ''' RelatingType. Several relationships appear twice here under different Relating names, such
    ''' as IfcRelConnectsStructuralMember, which has RelatingStructuralMember alongside
    ''' RelatedStructuralConnection.
    ''' </summary>
    Public Const RelatingActor_of_IfcRelAssignsToActor As String = "Reference to the information about the actor."

    Public Const RelatingApproval_of_IfcApprovalRelationship As String =
        "The approval that other approval is related to."

    Public Const RelatingApproval_of_IfcRelAssociatesApproval As String =
        "Reference to approval that is being applied using this relationship."

    Public Const RelatingApproval_of_IfcResourceApprovalRelationship As String =
        "The approval for the resource objects selected."

    Public Const RelatingBuildingElement_of_IfcRelCoversBldgElements As String = "Relationship to the element that is covered."


    Public Const RelatingBuildingElement_of_IfcRelVoidsElement As String =
        "Reference to element in which a void is created by associated feature subtraction element."

    Public Const RelatingClassification_of_IfcRelAssociatesClassification As String = "Classification applied to the objects."

    Public Const RelatingConnectionType_of_IfcRelConnectsPathElements As String =
        "Indication of the connection type in relation to the path of the RelatingObject."

    Public Const RelatingConstraint_of_IfcRelAssociatesConstraint As String =
        "Reference to constraint that is being applied using this relationship."

    Public Const RelatingConstraint_of_IfcResourceConstraintRelationship As String =
        "The constraint that is to be related."

    Public Const RelatingContext_of_IfcRelDeclares As String =
        "Reference to the IfcProject to which additional information is assigned."

    Public Const RelatingControl_of_IfcRelAssignsToControl As String =
        "Reference to the IfcControl that applies a control upon objects."

    Public Const RelatingDocument_of_IfcDocumentInformationRelationship As String =
        "The document that acts as the parent, referencing or original document in a relationship."

    Public Const RelatingDocument_of_IfcRelAssociatesDocument As String =
        "Document information or reference which is applied to the objects."

    Public Const RelatingElement_of_IfcRelConnectsElements As String =
        "Reference to a subtype of IfcElement that is connected by the connection relationship in the role of RelatingElement."

    Public Const RelatingElement_of_IfcRelConnectsStructuralActivity As String =
        "Reference to a structural item or element to which the specified activity is applied."

    Public Const RelatingElement_of_IfcRelInterferesElements As String =
        "Reference to a subtype of IfcElement that is the RelatingElement in the interference relationship."

    Public Const RelatingElement_of_IfcRelProjectsElement As String =
        "Element at which a projection is created by the associated IfcProjectionElement."

    Public Const RelatingFlowElement_of_IfcRelFlowControlElements As String =
        "Relationship to a distribution flow element"

    Public Const RelatingGroup_of_IfcRelAssignsToGroup As String =
        "Reference to group that contains all assigned group members."

    Public Const RelatingLibrary_of_IfcRelAssociatesLibrary As String =
        "Reference to a library, from which the definition of the property set is taken."

    ''' <summary>
    ''' RelatingMaterial is described for IfcMaterialRelationship and IfcRelAssociatesMaterial. The
    ''' material-relationship entry goes with RelatedMaterials and Expression of the same entity.
    ''' </summary>
    Public Const RelatingMaterial_of_IfcMaterialRelationship As String = "Reference to the relating material (the composite)."
    Public Const RelatingMaterial_of_IfcRelAssociatesMaterial As String =
        "Material definition assigned to the elements or element types."

    Public Const RelatingMonetaryUnit_of_IfcCurrencyRelationship As String =
        "The monetary unit from which an exchange is derived."

    Public Const RelatingObject_of_IfcRelAggregates As String =
        "The object definition, either an object type or an object occurrence, that represents the aggregation."

    Public Const RelatingObject_of_IfcRelDefinesByObject As String =
        "Object being part of an object type decomposition, acting as the 'declaring part' in the relationship."

    Public Const RelatingObject_of_IfcRelNests As String =
        "The object definition, either an non-product object type or a non-product object occurrence, that represents the nest."

    Public Const RelatingOpeningElement_of_IfcRelFillsElement As String =
        "Opening Element being filled by virtue of this relationship."

    Public Const RelatingOrganization_of_IfcOrganizationRelationship As String =
        "Organization which is the relating part of the relationship between organizations."

    Public Const RelatingPort_of_IfcRelConnectsPorts As String =
        "Reference to the first port that is connected by the objectified relationship."

    Public Const RelatingPort_of_IfcRelConnectsPortToElement As String =
        "Reference to an Port that is connected by the objectified relationship."

    Public Const RelatingPriorities_of_IfcRelConnectsPathElements As String = "Overriding priorities at this connection."

    Public Const RelatingProcess_of_IfcRelAssignsToProcess As String =
        "Reference to the process to which the objects are assigned to."

    Public Const RelatingProcess_of_IfcRelSequence As String = "Reference to the process, that is the predecessor."
    Public Const RelatingProduct_of_IfcRelAssignsToProduct As String =
        "Reference to the product or product type to which the objects are assigned to."

    Public Const RelatingPropertyDefinition_of_IfcRelDefinesByProperties As String =
        "Reference to the property set definition for that object or set of objects."

    Public Const RelatingReference_of_IfcExternalReferenceRelationship As String =
        "An external reference that can be used to tag an object within the range of IfcResourceObjectSelect."

    Public Const RelatingResource_of_IfcRelAssignsToResource As String =
        "Reference to the resource to which the objects are assigned to."

    Public Const RelatingSpace_of_IfcRelCoversSpaces As String = "Relationship to the space object that is covered."
    Public Const RelatingSpace_of_IfcRelSpaceBoundary As String =
        "Reference to one spaces that is delimited by this boundary."

    Public Const RelatingStructuralMember_of_IfcRelConnectsStructuralMember As String =
        "Reference to an instance of IfcStructuralMember (or its subclasses) which is connected to the specified structural connection."

    Public Const RelatingStructure_of_IfcRelContainedInSpatialStructure As String =
        "Spatial structure element, within which the element is contained."

    Public Const RelatingStructure_of_IfcRelReferencedInSpatialStructure As String =
        "Spatial structure element, within which the element is referenced."

    Public Const RelatingSystem_of_IfcRelServicesBuildings As String = "System that services the Buildings."
    Public Const RelatingTemplate_of_IfcRelDefinesByTemplate As String =
        "Property set template that provides the common definition of related property sets."

    ''' <summary>
    ''' RelatingType of IfcRelDefinesByType describes the type side. RelatedObjects of that entity,
    ''' in the RelatedObjects run, is its counterpart, and Types of IfcTypeObject, under T,
    ''' describes the link from the type.
    ''' </summary>
    Public Const RelatingType_of_IfcRelDefinesByType As String =
        "Reference to the type (or style) information for that object or set of objects."

    Public Const RelationshipType_of_IfcDocumentInformationRelationship As String =
        "Describes the type of relationship between documents."

    Public Const RelativePlacement_of_IfcLocalPlacement As String =
        "Geometric placement that defines the transformation from the related coordinate system into the relating."

    ''' <summary>
    ''' RemainingTime of IfcTaskTime and RemainingUsage and RemainingWork of IfcResourceTime form
    ''' the remaining-amount entries. StatusTime of both entities, under S, gives the time these
    ''' remainders are measured at.
    ''' </summary>
    Public Const RemainingTime_of_IfcTaskTime As String = "The amount of time remaining to complete a task."
    Public Const RemainingUsage_of_IfcResourceTime As String = ""
    Public Const RemainingWork_of_IfcResourceTime As String = "Indicates the work remaining to be completed by the resource."
    ''' <summary>
    ''' RepeatS and RepeatT of IfcSurfaceTexture, with TextureTransform, describe how a texture
    ''' wraps and is transformed. The S and T naming matches Coordinates of IfcTextureVertex and the
    ''' texture vertex list.
    ''' </summary>
    Public Const RepeatS_of_IfcSurfaceTexture As String = "The RepeatS field specifies how the texture wraps in the S direction."
    Public Const RepeatT_of_IfcSurfaceTexture As String = "The RepeatT field specifies how the texture wraps in the T direction."

    ''' <summary>
    ''' Representation, RepresentationContexts, RepresentationIdentifier, RepresentationMap,
    ''' RepresentationMaps, Representations, RepresentationsInContext and RepresentationType sort by
    ''' the letters after "Representation". Singular and plural names are therefore spread among the
    ''' others.
    ''' </summary>
    Public Const Representation_of_IfcProduct As String =
        "Reference to the representations of the product, being either a representation (IfcProductRepresentation) or as a special case a shape representations (IfcProductDefinitionShape)."

    Public Const RepresentationContexts_of_IfcContext As String = "Context of the representations used within the context."
    Public Const RepresentationIdentifier_of_IfcRepresentation As String =
        "The optional identifier of the representation as used within a project."

    Public Const RepresentationMap_of_IfcRepresentation As String =
        "Use of the representation within an IfcRepresentationMap."

    Public Const RepresentationMaps_of_IfcTypeProduct As String = "List of unique representation maps."

    Public Const Representations_of_IfcProductRepresentation As String =
        "Contained list of representations (including shape representations)."

    Public Const RepresentationsInContext_of_IfcRepresentationContext As String =
        "All shape representations that are defined in the same representation context."

    ''' <summary>
    ''' RepresentationType of IfcRepresentation carries the same wording as ContextType of
    ''' IfcRepresentationContext. The two constants are separate literals for different entities.
    ''' </summary>
    Public Const RepresentationType_of_IfcRepresentation As String =
        "The description of the type of a representation context."

    Public Const RepresentedMaterial_of_IfcMaterialDefinitionRepresentation As String =
        "Reference to the material to which the representation applies."

    Public Const RequestingApproval_of_IfcApproval As String =
        "The actor that is acting in the role specified at IfcOrganization or individually at IfcPerson and requesting an approval."

    ''' <summary>
    ''' ResourceOf and ResourceType have entries for IfcResource and IfcTypeResource. ResourceOf
    ''' differs between the two only in "for which ... is a resource" versus "to which ... is a
    ''' resource".
    ''' </summary>
    Public Const ResourceOf_of_IfcResource As String =
        "Set of relationships to other objects, e.g. products, processes, controls, resources or actors, for which this resource object is a resource."

    Public Const ResourceOf_of_IfcTypeResource As String =
        "Set of relationships to other objects, e.g. products, processes, controls, resources or actors to which this resource type is a resource."

    Public Const ResourceType_of_IfcTypeResource As String =
        "The type denotes a particular type that indicates the resource further."

    Public Const ResponsiblePerson_of_IfcAsset As String =
        "The person designated to be responsible for the asset."


    Public Const ResponsiblePersons_of_IfcInventory As String = "Persons who are responsible for the inventory."

    Public Const ResultForLoadGroup_of_IfcStructuralResultGroup As String =
        "Reference to an instance of IfcStructuralLoadGroup for which this instance represents the result."

    Public Const ResultGroupFor_of_IfcStructuralResultGroup As String =
        "Reference to an instance of IfcStructuralAnalysisModel for which this instance captures a result."

    Public Const Revision_of_IfcDocumentInformation As String = "Document revision designation."
    Public Const RiserHeight_of_IfcStairFlight As String = "Vertical distance from tread to tread."
    Public Const Role_of_IfcActorRole As String = "The name of the role played by an actor."
    Public Const Roles_of_IfcOrganization As String = "Roles played by the organization."
    Public Const Roles_of_IfcPerson As String = "Roles played by the person."
    Public Const Roles_of_IfcPersonAndOrganization As String = "Roles played by the person within the context of an organization."
    ''' <summary>
    ''' RotationalDisplacementRX, RY and RZ use the attribute letters R plus an axis. As a worked
    ''' case of lookup, the rotation about y for a single displacement load is
    ''' RotationalDisplacementRY_of_IfcStructuralLoadSingleDisplacement.
    ''' </summary>
    Public Const RotationalDisplacementRX_of_IfcStructuralLoadSingleDisplacement As String = "Rotation about the x-axis."
    Public Const RotationalDisplacementRY_of_IfcStructuralLoadSingleDisplacement As String = "Rotation about the y-axis."
    Public Const RotationalDisplacementRZ_of_IfcStructuralLoadSingleDisplacement As String = "Rotation about the z-axis."

    ''' <summary>
    ''' RotationalStiffnessByLength* belongs to IfcBoundaryEdgeCondition and RotationalStiffness* to
    ''' IfcBoundaryNodeCondition. Both sets share one sentence. TranslationalStiffness under T adds
    ''' a ByArea set for IfcBoundaryFaceCondition.
    ''' </summary>
    Public Const RotationalStiffnessByLengthX_of_IfcBoundaryEdgeCondition As String =
        "Rotational stiffness value about the x-axis of the coordinate system defined by the instance which uses this resource object."

    Public Const RotationalStiffnessByLengthY_of_IfcBoundaryEdgeCondition As String =
        "Rotational stiffness value about the y-axis of the coordinate system defined by the instance which uses this resource object."

    Public Const RotationalStiffnessByLengthZ_of_IfcBoundaryEdgeCondition As String =
        "Rotational stiffness value about the z-axis of the coordinate system defined by the instance which uses this resource object."

    Public Const RotationalStiffnessX_of_IfcBoundaryNodeCondition As String =
        "Rotational stiffness value about the x-axis of the coordinate system defined by the instance which uses this resource object."

    Public Const RotationalStiffnessY_of_IfcBoundaryNodeCondition As String =
        "Rotational stiffness value about the y-axis of the coordinate system defined by the instance which uses this resource object."

    Public Const RotationalStiffnessZ_of_IfcBoundaryNodeCondition As String =
        "Rotational stiffness value about the z-axis of the coordinate system defined by the instance which uses this resource object."

    Public Const RoundingRadius_of_IfcRoundedRectangleProfileDef As String =
        "Radius of the circular arcs by which all four corners of the rectangle are equally rounded."

    ''' <summary>
    ''' RowCells and IsHeading describe IfcTableRow, while Rows, Columns, Name and the NumberOf*
    ''' entries describe IfcTable. As a worked case, a row with IsHeading true counts towards
    ''' NumberOfHeadings, not NumberOfDataRows.
    ''' </summary>
    Public Const RowCells_of_IfcTableRow As String = "The data value of the table cell."
    Public Const Rows_of_IfcTable As String = "Reference to information content of rows."

    ''' <summary>
    ''' SameSense has four entities, each phrased differently: two describe agreement with a parent
    ''' geometry, one is a logical flag and one is the grid axis. All concern whether a direction is
    ''' kept or reversed.
    ''' </summary>
    Public Const SameSense_of_IfcCompositeCurveSegment As String =
        "An indicator of whether or not the sense of the segment agrees with, or opposes, that of the parent curve."

    Public Const SameSense_of_IfcEdgeCurve As String =
        "This logical flag indicates whether (TRUE), or not (FALSE) the senses of the edge and the curve defining the edge geometry are the same."

    Public Const SameSense_of_IfcFaceSurface As String =
        "This flag indicates whether the sense of the surface normal agrees with (TRUE), or opposes (FALSE), the sense of the topological normal to the face."

    Public Const SameSense_of_IfcGridAxis As String =
        "Defines whether the original sense of curve is used or whether it is reversed in the context of the grid axis."

    Public Const SbsmBoundary_of_IfcShellBasedSurfaceModel As String = ""

    ''' <summary>
    ''' Scale is listed for the general transformation operator and for IfcMapConversion. Scale2 and
    ''' Scale3 of the non-uniform operators follow. The map-conversion entry is tied to a unit
    ''' mismatch, while the operator entries are plain factors.
    ''' </summary>
    Public Const Scale_of_IfcCartesianTransformationOperator As String =
        "The scaling value specified for the transformation."

    Public Const Scale_of_IfcMapConversion As String =
        "Scale to be used, when the units of the CRS are not identical to the units of the engineering coordinate system."
    Public Const Scale2_of_IfcCartesianTransformationOperator2DnonUniform As String =
        "The scaling value specified for the transformation along the axis 2."

    Public Const Scale2_of_IfcCartesianTransformationOperator3DnonUniform As String =
        "The scaling value specified for the transformation along the axis 2."

    Public Const Scale3_of_IfcCartesianTransformationOperator3DnonUniform As String =
        "The scaling value specified for the transformation along the axis 3."

    Public Const ScheduleContour_of_IfcResourceTime As String =
        "Indicates how a resource should be leveled over time by adjusting the resource usage according to a specified curve."

    Public Const ScheduleDate_of_IfcEventTime As String = "The date on which an event is scheduled to occur."

    Public Const ScheduleDuration_of_IfcTaskTime As String =
        "The amount of time which is scheduled for completion of a task."

    Public Const ScheduleFinish_of_IfcResourceTime As String = "Indicates the time when the resource is scheduled to finish working."
    Public Const ScheduleFinish_of_IfcTaskTime As String = "The date on which a task is scheduled to be finished."
    Public Const ScheduleStart_of_IfcResourceTime As String = "Indicates the time when the resource is scheduled to start working."
    Public Const ScheduleStart_of_IfcTaskTime As String = "The date on which a task is scheduled to be started."

    Public Const ScheduleUsage_of_IfcResourceTime As String =
        "Indicates the amount of the resource used concurrently."

    Public Const ScheduleWork_of_IfcResourceTime As String = "Indicates the total work (e.g. person-hours) allocated to the task on behalf of the resource."
    ''' <summary>
    ''' The Scl entries describe derived scales. Read together, an operator with Scale 2 and no
    ''' Scale2 has Scl 2 and Scl2 2, while an operator with neither has both equal to 1. These
    ''' constants hold only the sentences; the derivation is not computed in this class.
    ''' </summary>
    Public Const Scl_of_IfcCartesianTransformationOperator As String =
        "The derived scale S of the transformation, equal to scale if that exists, or 1."

    Public Const Scl2_of_IfcCartesianTransformationOperator2DnonUniform As String =
        "The derived scale S(2) of the transformation along the axis 2 (normally the y axis), equal to Scale2 if that exists, or equal to the derived Scl1 (normally the x axis scale factor) otherwise."

    Public Const Scl2_of_IfcCartesianTransformationOperator3DnonUniform As String =
        "The derived scale S(2) of the transformation along the axis 2 (normally the y axis), equal to Scale2 if that exists, or equal to the derived Scl1 (normally the x axis scale factor) otherwise."

    Public Const Scl3_of_IfcCartesianTransformationOperator3DnonUniform As String =
        "The derived scale S(3) of the transformation along the axis 3 (normally the z axis), equal to Scale3 if that exists, or equal to the derived Scl1 (normally the x axis scale factor) otherwise."

    Public Const Scope_of_IfcDocumentInformation As String = "Scope for this document."

    Public Const SecondaryMeasureType_of_IfcSimplePropertyTemplate As String =
        "Secondary measure type assigned to the definition of the property."

    ''' <summary>
    ''' "&amp;#945;", "&amp;#946;" and "&amp;#947;" in this literal are stored as numeric character
    ''' references, not as the letters they stand for. VB does not decode them, so a consumer that
    ''' shows the value as plain text shows the references themselves.
    ''' </summary>
    Public Const SecondaryPlaneAngle_of_IfcLightDistributionData As String =
        "The list of secondary plane angles (the &#945;, &#946; or &#947; angles) according to the light distribution curve chosen."

    Public Const SecondaryUnit_of_IfcSimplePropertyTemplate As String = "Secondary unit assigned to the definition of the property."
    ''' <summary>
    ''' SecondMullionOffset and SecondTransomOffset of IfcWindowLiningProperties are the
    ''' second-separator counterparts of FirstMullionOffset and FirstTransomOffset under F. Each
    ''' pair is worded in parallel apart from the axis named.
    ''' </summary>
    Public Const SecondMullionOffset_of_IfcWindowLiningProperties As String =
        "Offset of the mullion centerline for the second mullion, measured along the x-axis of the window placement co-ordinate system."

    ''' <summary>
    ''' SecondOperand of IfcBooleanResult goes with FirstOperand and Operator of the same entity,
    ''' under F and O. Dim_of_IfcBooleanResult, under D, completes that entity's entries.
    ''' </summary>
    Public Const SecondOperand_of_IfcBooleanResult As String = "The second operand specified for the operation."
    Public Const SecondTransomOffset_of_IfcWindowLiningProperties As String =
        "Offset of the transom centerline for the second transom, measured along the x-axis of the window placement co-ordinate system."

    ''' <summary>
    ''' SectionDefinition, LongitudinalEndPosition, LongitudinalStartPosition, ReinforcementRole,
    ''' TransversePosition and CrossSectionReinforcementDefinitions describe
    ''' IfcSectionReinforcementProperties. They are spread across C, L, R, S and T.
    ''' </summary>
    Public Const SectionDefinition_of_IfcSectionReinforcementProperties As String =
        "Definition of the cross section profile and longitudinal section type."

    Public Const SectionType_of_IfcSectionProperties As String =
        "An indicator whether a specific piece of a cross section is uniform or tapered in longitudinal direction."

    Public Const Segments_of_IfcCompositeCurve As String = "The component bounded curves, their transitions and senses."

    ''' <summary>
    ''' Segments has a composite-curve and an indexed-poly-curve entry. The indexed entry says each
    ''' segment holds indices into the point list, and Points_of_IfcIndexedPolyCurve, under P,
    ''' describes that list.
    ''' </summary>
    Public Const Segments_of_IfcIndexedPolyCurve As String =
        "List of straight line and circular arc segments, each providing a list of indices into the Cartesian point list."

    ''' <summary>
    ''' SelfIntersect has six entities. Each text says the flag is for information only, worded with
    ''' small differences in punctuation and phrasing.
    ''' </summary>
    Public Const SelfIntersect_of_IfcBSplineCurve As String =
        "Indication whether the curve self-intersects or not; it is for information only."

    Public Const SelfIntersect_of_IfcBSplineSurface As String =
        "Flag to indicate whether, or not, surface is self-intersecting; this is for information only."

    Public Const SelfIntersect_of_IfcCompositeCurve As String =
        "Indication of whether the curve intersects itself or not; this is for information only."

    Public Const SelfIntersect_of_IfcIndexedPolyCurve As String =
        "Indication of whether the curve intersects itself or not; this is for information only."

    Public Const SelfIntersect_of_IfcOffsetCurve2D As String =
        "An indication of whether the offset curve self-intersects; this is for information only."

    Public Const SelfIntersect_of_IfcOffsetCurve3D As String =
        "An indication of whether the offset curve self-intersects, this is for information only."

    ''' <summary>
    ''' SelfWeightCoefficients of IfcStructuralLoadCase describes ratios for including self weight.
    ''' As a worked case, a coefficient of 1 along the gravity direction includes the full self
    ''' weight, and 0 leaves it out.
    ''' </summary>
    Public Const SelfWeightCoefficients_of_IfcStructuralLoadCase As String =
        "The self weight coefficients specify ratios at which loads due to weight of members shall be included in the load case."

    ''' <summary>
    ''' SemiAxis1 and SemiAxis2 are listed for IfcEllipse and IfcEllipseProfileDef, ordered by
    ''' attribute first. The curve entries say the value shall be positive, while the profile
    ''' entries do not.
    ''' </summary>
    Public Const SemiAxis1_of_IfcEllipse As String = "The first radius of the ellipse which shall be positive."
    Public Const SemiAxis1_of_IfcEllipseProfileDef As String = "The first radius of the ellipse."
    Public Const SemiAxis2_of_IfcEllipse As String = "The second radius of the ellipse which shall be positive."
    Public Const SemiAxis2_of_IfcEllipseProfileDef As String = "The second radius of the ellipse."

    Public Const SenseAgreement_of_IfcTrimmedCurve As String =
        "Flag to indicate whether the direction of the trimmed curve agrees with or is opposed to the direction of the basis curve."

    Public Const SequenceType_of_IfcRelSequence As String = "The way in which the time lag applies to the sequence."

    ''' <summary>
    ''' ServicedBySystems of IfcSpatialElement and ServicesBuildings of IfcSystem describe the two
    ''' ends of IfcRelServicesBuildings. RelatedBuildings and RelatingSystem of that relationship
    ''' are under R.
    ''' </summary>
    Public Const ServicedBySystems_of_IfcSpatialElement As String =
        "Set of relationships to systems, that provides a certain service to the spatial element for which it is defined."

    Public Const ServicesBuildings_of_IfcSystem As String =
        "Reference to the building spatial structure via the objectified relationship IfcRelServicesBuildings, which is serviced by the system."

    Public Const SetPointValue_of_IfcPropertyBoundedValue As String =
        "Set point value as typically used for operational value setting."

    ''' <summary>
    ''' ShapeAspectStyle has five entities. The two door entries share the short text "Pointer to
    ''' the shape aspect, if given.", while the window and permeable-covering entries give longer
    ''' explanations. The door and window wording differs only in the literals.
    ''' </summary>
    Public Const ShapeAspectStyle_of_IfcDoorLiningProperties As String = "Pointer to the shape aspect, if given."
    Public Const ShapeAspectStyle_of_IfcDoorPanelProperties As String = "Pointer to the shape aspect, if given."

    Public Const ShapeAspectStyle_of_IfcPermeableCoveringProperties As String =
        "Optional link to a shape aspect definition, which points to the part of the geometric representation of the window style, which is used to represent the permeable covering."

    Public Const ShapeAspectStyle_of_IfcWindowLiningProperties As String =
        "Optional link to a shape aspect definition, which points to the part of the geometric representation of the window style, which is used to represent the lining."

    Public Const ShapeAspectStyle_of_IfcWindowPanelProperties As String =
        "Optional link to a shape aspect definition, which points to the part of the geometric representation of the window style, which is used to represent the panel."

    Public Const ShapeOfProduct_of_IfcProductDefinitionShape As String =
        "The IfcProductDefinitionShape shall be used to provide a representation for a single instance of IfcProduct."

    Public Const ShapeRepresentations_of_IfcShapeAspect As String = "List of shape representations."

    Public Const SharedPlacement_of_IfcStructuralAnalysisModel As String =
        "Object placement which shall be common to all items and activities which are grouped into this instance of IfcStructuralAnalysisModel."

    Public Const ShearReinforcement_of_IfcSurfaceReinforcementArea As String = "Shear reinforcement."
    Public Const SheethDiameter_of_IfcTendonType As String =
        "Diameter of the sheeth (duct) around the tendon, if there is one with this type of tendon."

    Public Const Side_of_IfcSurfaceStyle As String = "An indication of which side of the surface to apply the style."
    Public Const SiteAddress_of_IfcSite As String = "Address given to the site for postal purposes."

    ''' <summary>
    ''' Sizeable is described for IfcDoorStyle and IfcWindowStyle with different subjects: the door
    ''' text names the mapped representation and the window text names ShapeStyle. Both mention only
    ''' the FALSE case explicitly.
    ''' </summary>
    Public Const Sizeable_of_IfcDoorStyle As String =
        "The Boolean indicates, whether the attached IfcMappedRepresentation (if given) can be sized (using scale factor of transformation), or not (FALSE)."

    Public Const Sizeable_of_IfcWindowStyle As String =
        "The Boolean indicates, whether the attached ShapeStyle can be sized (using scale factor of transformation), or not (FALSE)."

    Public Const SizeInX_of_IfcPlanarExtent As String = "The extent in the direction of the x-axis."
    Public Const SizeInY_of_IfcPlanarExtent As String = "The extent in the direction of the y-axis."

    ''' <summary>
    ''' SlippageX, Y and Z of IfcSlippageConnectionCondition share the closing clause about "the
    ''' coordinate system defined by the instance which uses this resource object". The stiffness
    ''' entries under R and T use the same clause.
    ''' </summary>
    Public Const SlippageX_of_IfcSlippageConnectionCondition As String =
        "Slippage in x-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const SlippageY_of_IfcSlippageConnectionCondition As String =
        "Slippage in y-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const SlippageZ_of_IfcSlippageConnectionCondition As String =
        "Slippage in z-direction of the coordinate system defined by the instance which uses this resource object."

    ''' <summary>
    ''' Sort of IfcClassificationReference, together with ReferencedSource and HasReferences,
    ''' describes the reference hierarchy. ReferenceTokens of IfcClassification describes the
    ''' delimiters between facets.
    ''' </summary>
    Public Const Sort_of_IfcClassificationReference As String =
        "Optional identifier to sort the set of classification references within the referenced source (either a classification facet of higher level, or the classification system itself)."

    Public Const Source_of_IfcClassification As String = "Source (or publisher) for this classification."
    Public Const SourceCRS_of_IfcCoordinateOperation As String = "Source coordinate reference system for the operation."

    Public Const SourceOfResultGroup_of_IfcStructuralLoadGroup As String =
        "Results which were computed using this load group."

    ''' <summary>
    ''' SpecularColour and SpecularHighlight of IfcSurfaceStyleRendering, with DiffuseColour,
    ''' DiffuseTransmissionColour, ReflectionColour, TransmissionColour and ReflectanceMethod, make
    ''' up that entity's rendering inputs. They are spread across the list by letter.
    ''' </summary>
    Public Const SpecularColour_of_IfcSurfaceStyleRendering As String =
        "The specular part of the reflectance equation can be given as either a colour or a scalar factor."

    Public Const SpecularHighlight_of_IfcSurfaceStyleRendering As String =
        "The exponent or roughness part of the specular reflectance."

    Public Const SpineCurve_of_IfcSectionedSpine As String = "A single composite curve, that defines the spine curve."

    Public Const SpreadAngle_of_IfcLightSourceSpot As String =
        "Definition from ISO/CD 10303-46:1992: This planar angle measure is the angle between the line that starts at the position of the spot light source and is in the direction of the spot light source and any line on the boundary of the cone of influence."

    ''' <summary>
    ''' Start of IfcWorkTime sorts before StartOfNextHatchLine, StartParam, StartProfile and
    ''' StartTime because the shorter name comes first. The StartTime entries then list
    ''' IfcTimePeriod, IfcTimeSeries and IfcWorkControl in entity order.
    ''' </summary>
    Public Const Start_of_IfcWorkTime As String =
        "Start date of the work time (0:00), that might be further restricted by a recurrence pattern."

    Public Const StartOfNextHatchLine_of_IfcFillAreaStyleHatching As String =
        "A repetition factor that determines the distance between adjacent hatch lines."

    Public Const StartParam_of_IfcFixedReferenceSweptAreaSolid As String =
        "The parameter value on the Directrix at which the sweeping operation commences."

    Public Const StartParam_of_IfcSurfaceCurveSweptAreaSolid As String =
        "The parameter value on the Directrix at which the sweeping operation commences."

    Public Const StartParam_of_IfcSweptDiskSolid As String =
        "The parameter value on the Directrix at which the sweeping operation commences."

    Public Const StartProfile_of_IfcSectionProperties As String =
        "The cross section profile at the start point of the longitudinal section."

    Public Const StartTime_of_IfcTimePeriod As String = "Start time of the time period."
    Public Const StartTime_of_IfcTimeSeries As String = "The start time of a time series."
    Public Const StartTime_of_IfcWorkControl As String = "The start time of the schedule."

    ''' <summary>
    ''' State of IfcOwnerHistory and AccessState of IfcSimplePropertyTemplate describe access states
    ''' for different entities. ChangeAction of IfcOwnerHistory, under C, is the other enumerated
    ''' field of that entity.
    ''' </summary>
    Public Const State_of_IfcOwnerHistory As String = "Enumeration that defines the current access state of the object."

    ''' <summary>
    ''' Status has seven entities. Only the approval entry lists example values. Statuses are free
    ''' text in these descriptions and are not typed here.
    ''' </summary>
    Public Const Status_of_IfcActionRequest As String = "The status currently assigned to the request."

    Public Const Status_of_IfcApproval As String =
        "The result or current status of the approval, e.g. Requested, Processed, Approved, Not Approved."

    Public Const Status_of_IfcCostSchedule As String = "The current status of a cost schedule."
    Public Const Status_of_IfcDocumentInformation As String = "The current status of the document."
    Public Const Status_of_IfcPermit As String = "The status currently assigned to the permit."
    Public Const Status_of_IfcProjectOrder As String = "The current status of a project order."
    Public Const Status_of_IfcTask As String = "Current status of the task."

    Public Const StatusTime_of_IfcResourceTime As String =
        "Indicates the date and time for which status values are applicable; particularly completion, actual, and remaining values."

    Public Const StatusTime_of_IfcTaskTime As String = "The date or time at which the status of the tasks within the schedule is analyzed."
    ''' <summary>
    ''' SteelGrade of IfcReinforcementBarProperties holds a description, while SteelGrade of
    ''' IfcReinforcingElement holds only "Deprecated.", following the same
    ''' occurrence-versus-properties split as the other reinforcement entries.
    ''' </summary>
    Public Const SteelGrade_of_IfcReinforcementBarProperties As String = "The nominal steel grade defined according to local standards."
    Public Const SteelGrade_of_IfcReinforcingElement As String = "Deprecated."

    ''' <summary>
    ''' StyledByItem of IfcRepresentationItem and Item of IfcStyledItem describe the two ends of one
    ''' link. Styles of IfcStyledItem, IfcPresentationStyleAssignment and IfcSurfaceStyle follow
    ''' with their own texts.
    ''' </summary>
    Public Const StyledByItem_of_IfcRepresentationItem As String =
        "Reference to the IfcStyledItem that provides presentation information to the representation, e.g. a curve style, including colour and thickness to a geometric curve."

    Public Const Styles_of_IfcPresentationStyleAssignment As String =
        "A set of presentation styles that are assigned to styled items."

    Public Const Styles_of_IfcStyledItem As String =
        "Representation styles which are assigned, either to an geometric representation item, or to a material definition."

    Public Const Styles_of_IfcSurfaceStyle As String = "A collection of different surface styles."

    Public Const SubmittedOn_of_IfcCostSchedule As String =
        "The date and time on which the cost schedule was submitted."

    Public Const SuffixTitles_of_IfcPerson As String =
        "The word, or group of words, which specify the person's social and/or professional standing and appear after his/her names."

    Public Const SupportedLength_of_IfcRelConnectsStructuralMember As String =
        "Defines the 'supported length' of this structural connection."

    Public Const SurfaceColour_of_IfcSurfaceStyleShading As String = "The colour used to render the surface."

    Public Const SurfaceForm_of_IfcBSplineSurface As String =
        "Indicator of special surface types."

    ''' <summary>
    ''' SurfaceOnRelatedElement and SurfaceOnRelatingElement of IfcConnectionSurfaceGeometry sort
    ''' Related before Relating. The curve, point and volume connection geometries follow the same
    ''' pattern.
    ''' </summary>
    Public Const SurfaceOnRelatedElement_of_IfcConnectionSurfaceGeometry As String =
        "Surface at which the relating element is aligned at the related element, given in the LCS of the related element."

    Public Const SurfaceOnRelatingElement_of_IfcConnectionSurfaceGeometry As String =
        "Surface at which related object is aligned at the relating element, given in the LCS of the relating element."

    ''' <summary>
    ''' SurfaceReinforcement1 and SurfaceReinforcement2, with ShearReinforcement, describe
    ''' IfcSurfaceReinforcementArea. The numbers 1 and 2 correspond to the positive and negative
    ''' local z sides in their texts.
    ''' </summary>
    Public Const SurfaceReinforcement1_of_IfcSurfaceReinforcementArea As String =
        "Reinforcement at the face of the member which is located at the side of the positive local z direction of the surface member."

    Public Const SurfaceReinforcement2_of_IfcSurfaceReinforcementArea As String =
        "Reinforcement at the face of the member which is located at the side of the negative local z direction of the surface member."

    Public Const SweptArea_of_IfcSweptAreaSolid As String = "The surface defining the area to be swept."
    Public Const SweptCurve_of_IfcSweptSurface As String = "The curve to be swept in defining the surface."
    Public Const SystemType_of_IfcDistributionPort As String = "Enumeration that identifies the system type."

    ''' <summary>
    ''' Tag is described for IfcElement, IfcProxy and IfcTypeProduct. The first two share identical
    ''' wording, and the type entry changes "instance" to "type" and gives an article-number
    ''' example.
    ''' </summary>
    Public Const Tag_of_IfcElement As String =
        "The tag (or label) identifier at the particular instance of a product, e.g. the serial number, or the position number."

    Public Const Tag_of_IfcProxy As String =
        "The tag (or label) identifier at the particular instance of a product, e.g. the serial number, or the position number."

    Public Const Tag_of_IfcTypeProduct As String =
        "The tag (or label) identifier at the particular type of a product, e.g. the article number (like the EAN)."

    Public Const TargetCRS_of_IfcCoordinateOperation As String = "Target coordinate reference system for the operation."

    ''' <summary>
    ''' TargetScale, TargetView and UserDefinedTargetView describe
    ''' IfcGeometricRepresentationSubContext. The last applies only when TargetView is set to
    ''' USERDEFINED, a rule stated only in its text.
    ''' </summary>
    Public Const TargetScale_of_IfcGeometricRepresentationSubContext As String =
        "The target plot scale of the representation to which this representation context applies."

    Public Const TargetView_of_IfcGeometricRepresentationSubContext As String =
        "Target view of the representation to which this representation context applies."

    Public Const TaskTime_of_IfcTask As String = "Time related information for the task."

    Public Const TelephoneNumbers_of_IfcTelecomAddress As String =
        "The list of telephone numbers at which telephone messages may be received."

    Public Const TemplateType_of_IfcComplexPropertyTemplate As String = ""

    ''' <summary>
    ''' TemplateType has three entities. The property-set template names type, occurrence and
    ''' performance-history use, and the simple template names six property kinds. These kinds are
    ''' stated in text only, not as an enumeration here.
    ''' </summary>
    Public Const TemplateType_of_IfcPropertySetTemplate As String =
        "Property set type defining whether the property set is applicable to a type (subtypes of IfcTypeObject), to an occurrence (subtypes of IfcObject), or as a special case to a performance history."

    Public Const TemplateType_of_IfcSimplePropertyTemplate As String =
        "Property type defining whether the property template defines a property with a single value, a bounded value, a list value, a table value, an enumerated value, or a reference value."

    ''' <summary>
    ''' TensionFailureX, Y and Z mirror CompressionFailureX, Y and Z under C for
    ''' IfcFailureConnectionCondition. Both sets use the sentence "... force in
    ''' &lt;axis&gt;-direction leading to failure of the connection."
    ''' </summary>
    Public Const TensionFailureX_of_IfcFailureConnectionCondition As String =
        "Tension force in x-direction leading to failure of the connection."

    Public Const TensionFailureY_of_IfcFailureConnectionCondition As String =
        "Tension force in y-direction leading to failure of the connection."

    Public Const TensionFailureZ_of_IfcFailureConnectionCondition As String =
        "Tension force in z-direction leading to failure of the connection."

    Public Const TensionForce_of_IfcTendon As String =
        "The maximum allowed tension force that can be applied on the tendon."

    ''' <summary>
    ''' TexCoordIndex of IfcIndexedTriangleTextureMap indexes texture vertices per triangle vertex.
    ''' As a worked case, a face set of 4 triangles gives 4 inner lists of 3 indices each. TexCoords
    ''' and TexCoordsList describe the lists these indices point into.
    ''' </summary>
    Public Const TexCoordIndex_of_IfcIndexedTriangleTextureMap As String =
        "Index into the IfcTextureVertexList for each vertex of the triangles representing the IfcTriangulatedFaceSet."

    Public Const TexCoords_of_IfcIndexedTextureMap As String = "Indexable list of texture vertices."
    Public Const TexCoordsList_of_IfcTextureVertexList As String =
        "List of texture vertices defined by S-coordinate and T-coordinate."

    ''' <summary>
    ''' TextAlign, TextDecoration, TextIndent and TextTransform of IfcTextStyleTextModel are
    ''' interleaved with TextCharacterAppearance, TextFontStyle and TextStyle of IfcTextStyle. They
    ''' are sorted by the word after "Text", not by entity.
    ''' </summary>
    Public Const TextAlign_of_IfcTextStyleTextModel As String =
        "This property describes how text is aligned horizontally within the element."

    Public Const TextCharacterAppearance_of_IfcTextStyle As String = "A character style to be used for presented text."

    Public Const TextDecoration_of_IfcTextStyleTextModel As String =
        "This property describes decorations that are added to the text of an element."

    Public Const TextFontStyle_of_IfcTextStyle As String = "The style applied to the text font for its visual appearance."

    Public Const TextIndent_of_IfcTextStyleTextModel As String =
        "The property specifies the indentation that appears before the first formatted line."

    Public Const TextStyle_of_IfcTextStyle As String = "The style applied to the text block for its visual appearance."

    Public Const TextTransform_of_IfcTextStyleTextModel As String =
        "This property describes how text characters may transform to upper case, lower case, or capitalized case, independent of the character case used in the text literal."

    Public Const Textures_of_IfcSurfaceStyleWithTextures As String = "The textures applied to the surface."

    Public Const TextureTransform_of_IfcSurfaceTexture As String =
        "The TextureTransform defines a 2D transformation that is applied to the texture coordinates."

    ''' <summary>
    ''' TheActor, TheOrganization and ThePerson sort with TheoryType because all begin with "The".
    ''' TheoryType falls between TheOrganization and ThePerson, since "theor" comes before "thep"
    ''' only up to the fourth letter and "o" comes before "p".
    ''' </summary>
    Public Const TheActor_of_IfcActor As String = "Information about the actor."
    Public Const TheOrganization_of_IfcPersonAndOrganization As String = "The organization to which the person is related."

    Public Const TheoryType_of_IfcStructuralResultGroup As String =
        "Specifies the analysis theory used to obtain the respective results."

    Public Const ThePerson_of_IfcPersonAndOrganization As String = "The person who is related to the organization."

    Public Const ThermodynamicTemperatureExponent_of_IfcDimensionalExponents As String =
        "The power of the thermodynamic temperature base quantity."

    ''' <summary>
    ''' Thickness has three entities, and the L-profile entry uses the symbol ts, which
    ''' WallThickness and WebThickness also use. ThresholdDepth, ThresholdOffset and
    ''' ThresholdThickness of the door lining follow.
    ''' </summary>
    Public Const Thickness_of_IfcCenterLineProfileDef As String = "Constant thickness applied along the center line."
    Public Const Thickness_of_IfcLShapeProfileDef As String = "Constant wall thickness of profile, see illustration above (= ts)."

    Public Const Thickness_of_IfcStructuralSurfaceMember As String =
        "Defines the typically understood thickness of the structural surface member, measured normal to its reference surface."

    Public Const ThresholdDepth_of_IfcDoorLiningProperties As String =
        "Depth (dimension in plane perpendicular to door leaf) of the door threshold."

    Public Const ThresholdOffset_of_IfcDoorLiningProperties As String =
        "Offset (dimension in plane perpendicular to door leaf) of the door threshold."

    Public Const ThresholdThickness_of_IfcDoorLiningProperties As String =
        "Thickness of the door threshold as explained in the figure above."

    ''' <summary>
    ''' Tiles, TilingPattern and TilingScale of IfcFillAreaStyleTiles sort together. As a worked
    ''' case of TilingScale, a value of 2 doubles the size of each tile as placed.
    ''' </summary>
    Public Const Tiles_of_IfcFillAreaStyleTiles As String =
        "A set of constituents of the tile being a styled item that is used as the annotation symbol for tiling the filled area."

    Public Const TilingPattern_of_IfcFillAreaStyleTiles As String =
        "A two direction repeat factor defining the shape and relative positioning of the tiles."

    Public Const TilingScale_of_IfcFillAreaStyleTiles As String =
        "The scale factor applied to each tile as it is placed in the annotation fill area."

    Public Const TimeExponent_of_IfcDimensionalExponents As String = "The power of the time base quantity."

    ''' <summary>
    ''' TimeLag of IfcRelSequence refers to SequenceType for its meaning. UserDefinedSequenceType,
    ''' under U, lists the four standard sequence types in its text. As a worked case, FINISH_START
    ''' with a lag of 2 days starts the successor 2 days after the predecessor finishes.
    ''' </summary>
    Public Const TimeLag_of_IfcRelSequence As String =
        "Time duration of the sequence, it is the time lag between the predecessor and the successor as specified by the SequenceType."

    Public Const TimeOfApproval_of_IfcApproval As String =
        "Date and time when the result of the approval process is produced."

    Public Const TimePeriods_of_IfcRecurrencePattern As String =
        "List of time periods that are defined by a start and end time of the recurring element (day)."

    ''' <summary>
    ''' TimeSeriesDataType, TimeStamp and TimeStep each belong to a different time-series entity.
    ''' TimeStep of IfcRegularTimeSeries is a spacing; as a worked case, a step of one hour with 24
    ''' values spans a day.
    ''' </summary>
    Public Const TimeSeriesDataType_of_IfcTimeSeries As String = "The time series data type."
    Public Const TimeStamp_of_IfcIrregularTimeSeriesValue As String = "The specification of the time point."
    Public Const TimeStep_of_IfcRegularTimeSeries As String =
        "A duration of time intervals between values."

    Public Const TimeValue_of_IfcQuantityTime As String = "Time measure value of this quantity."
    ''' <summary>
    ''' ToMaterialConstituentSet, ToMaterialLayerSet and ToMaterialProfileSet describe the link from
    ''' a material part back to its set. MaterialConstituents, MaterialLayers and MaterialProfiles,
    ''' under M, describe the forward links.
    ''' </summary>
    Public Const ToMaterialConstituentSet_of_IfcMaterialConstituent As String =
        "Material constituent set in which this material constituent is included."

    Public Const ToMaterialLayerSet_of_IfcMaterialLayer As String =
        "Reference to the IfcMaterialLayerSet in which the material layer is included."

    Public Const ToMaterialProfileSet_of_IfcMaterialProfile As String =
        "Material profile set in which this material profile is included."

    ''' <summary>
    ''' The Top* entries mirror the Bottom* entries of IfcAsymmetricIShapeProfileDef under B, with
    ''' "lower" and "upper" swapped where edges and faces are named. Keep the pairs parallel when
    ''' editing either flange.
    ''' </summary>
    Public Const TopFlangeEdgeRadius_of_IfcAsymmetricIShapeProfileDef As String = "Radius of the lower edges of the top flange."

    Public Const TopFlangeFilletRadius_of_IfcAsymmetricIShapeProfileDef As String =
        "The fillet between the web and the top flange."

    Public Const TopFlangeSlope_of_IfcAsymmetricIShapeProfileDef As String = "Slope of the lower faces of the top flange."

    Public Const TopFlangeThickness_of_IfcAsymmetricIShapeProfileDef As String = "Flange thickness of the top flange."

    Public Const TopFlangeWidth_of_IfcAsymmetricIShapeProfileDef As String =
        "Extent of the top flange, defined parallel to the x axis of the position coordinate system."

    ''' <summary>
    ''' TopXDim and TopXOffset of IfcTrapeziumProfileDef go with BottomXDim and YDim. As a worked
    ''' case, a bottom of 10, a top of 6 and an offset of 2 place the top line from x = 2 to x = 8
    ''' over the bottom's 0 to 10.
    ''' </summary>
    Public Const TopXDim_of_IfcTrapeziumProfileDef As String =
        "The extent of the top line measured along the implicit x-axis."

    Public Const TopXOffset_of_IfcTrapeziumProfileDef As String =
        "Offset from the beginning of the top line to the bottom line, measured along the implicit x-axis."

    Public Const TotalCrossSectionArea_of_IfcReinforcementBarProperties As String =
        "The total effective cross-section area of the reinforcement of a specific steel grade."

    ''' <summary>
    ''' TotalFloat is described for IfcTaskTime as a difference between available and scheduled
    ''' duration. As a worked case, 10 available days and 7 scheduled days give a float of 3.
    ''' FreeFloat of the same entity, under F, is described separately.
    ''' </summary>
    Public Const TotalFloat_of_IfcTaskTime As String =
        "The difference between the duration available to carry out a task and the scheduled duration of the task."

    Public Const TotalFloat_of_IfcWorkControl As String = "The total time float of the entire work schedule."
    Public Const TotalReplacementCost_of_IfcAsset As String = "The total cost of replacement of the asset."
    ''' <summary>
    ''' TotalThickness of IfcMaterialLayerSet is described as derived by a named function. The
    ''' function exists only as a name in this text, and no member here computes the thickness.
    ''' </summary>
    Public Const TotalThickness_of_IfcMaterialLayerSet As String =
        "Total thickness of the material layer set is derived from the function IfcMlsTotalThickness."

    Public Const Town_of_IfcPostalAddress As String = "The name of a town."

    ''' <summary>
    ''' Transition of IfcCompositeCurveSegment is used, according to the text of
    ''' ClosedCurve_of_IfcCompositeCurve, to derive whether the curve is closed. Both facts are
    ''' stated only in the literals.
    ''' </summary>
    Public Const Transition_of_IfcCompositeCurveSegment As String =
        "The state of transition (i.e., geometric continuity from the last point of this segment to the first point of the next segment) in a composite curve."

    ''' <summary>
    ''' TranslationalStiffnessByArea*, ByLength* and the plain forms each have X, Y and Z entries
    ''' for the face, edge and node conditions, and all share one sentence. The nine entries must be
    ''' kept in step if that sentence changes.
    ''' </summary>
    Public Const TranslationalStiffnessByAreaX_of_IfcBoundaryFaceCondition As String =
        "Translational stiffness value in x-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessByAreaY_of_IfcBoundaryFaceCondition As String =
        "Translational stiffness value in y-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessByAreaZ_of_IfcBoundaryFaceCondition As String =
        "Translational stiffness value in z-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessByLengthX_of_IfcBoundaryEdgeCondition As String =
        "Translational stiffness value in x-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessByLengthY_of_IfcBoundaryEdgeCondition As String =
        "Translational stiffness value in y-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessByLengthZ_of_IfcBoundaryEdgeCondition As String =
        "Translational stiffness value in z-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessX_of_IfcBoundaryNodeCondition As String =
        "Translational stiffness value in x-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessY_of_IfcBoundaryNodeCondition As String =
        "Translational stiffness value in y-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TranslationalStiffnessZ_of_IfcBoundaryNodeCondition As String =
        "Translational stiffness value in z-direction of the coordinate system defined by the instance which uses this resource object."

    Public Const TransmissionColour_of_IfcSurfaceStyleLighting As String =
        "Describes how the light falling on a body is totally or partially transmitted."

    Public Const TransmissionColour_of_IfcSurfaceStyleRendering As String =
        "The transmissive part of the reflectance equation can be given as either a colour or a scalar factor."

    ''' <summary>
    ''' TransomOffset and TransomThickness of IfcDoorLiningProperties are linked in the thickness
    ''' text, which says it applies "if the TransomOffset attribute is set". TransomThickness of the
    ''' window lining follows with its own wording.
    ''' </summary>
    Public Const TransomOffset_of_IfcDoorLiningProperties As String =
        "Offset of the transom (if given) which divides the door leaf from a glazing (or window) above."

    Public Const TransomThickness_of_IfcDoorLiningProperties As String =
        "Thickness (width in plane parallel to door leaf) of the transom (if provided - that is, if the TransomOffset attribute is set), which divides the door leaf from a glazing (or window) above."

    Public Const TransomThickness_of_IfcWindowLiningProperties As String =
        "Thickness of the transom (horizontal separator of window panels within a window), measured parallel to the window elevation plane."

    Public Const Transparency_of_IfcSurfaceStyleShading As String = "The transparency field specifies how 'clear' an object is, with 1."

    ''' <summary>
    ''' TransverseBarCrossSectionArea, TransverseBarNominalDiameter and TransverseBarSpacing for
    ''' IfcReinforcingMesh hold only "Deprecated.". Each IfcReinforcingMeshType entry after them
    ''' carries the description, matching the LongitudinalBar* entries under L.
    ''' </summary>
    Public Const TransverseBarCrossSectionArea_of_IfcReinforcingMesh As String = "Deprecated."

    Public Const TransverseBarCrossSectionArea_of_IfcReinforcingMeshType As String =
        "The effective cross-section area of the transverse bars of the mesh."

    Public Const TransverseBarNominalDiameter_of_IfcReinforcingMesh As String = "Deprecated."

    Public Const TransverseBarNominalDiameter_of_IfcReinforcingMeshType As String =
        "The nominal diameter denoting the cross-section size of the transverse bars."

    Public Const TransverseBarSpacing_of_IfcReinforcingMesh As String =
        "Deprecated."

    Public Const TransverseBarSpacing_of_IfcReinforcingMeshType As String =
        "The spacing between the transverse bars."

    Public Const TransversePosition_of_IfcSectionReinforcementProperties As String =
        "The position for the section reinforcement properties in transverse direction."

    ''' <summary>
    ''' TreadLength and RiserHeight of IfcStairFlight describe the step geometry. As a worked case,
    ''' 12 risers of 0.175 give a total rise of 2.1, a relation the constants do not compute.
    ''' </summary>
    Public Const TreadLength_of_IfcStairFlight As String =
        "Horizontal distance from the front to the back of the tread."

    ''' <summary>
    ''' TreeRootExpression of IfcCsgSolid is the only entry for that entity. Its text names
    ''' primitives whose own dimensions, such as XLength of IfcBlock and Height of
    ''' IfcRightCircularCylinder, are described elsewhere.
    ''' </summary>
    Public Const TreeRootExpression_of_IfcCsgSolid As String =
        "Boolean expression of primitives and regularized operators describing the solid."

    ''' <summary>
    ''' The Trim* names hold an underscore inside the attribute part. Splitting
    ''' "Trim1_Cartesian_of_IfcTrimmedCurve" at the "_of_" segment gives attribute "Trim1_Cartesian"
    ''' and entity "IfcTrimmedCurve". Splitting at the first underscore would wrongly give "Trim1".
    ''' </summary>
    Public Const Trim1_Cartesian_of_IfcTrimmedCurve As String = ""
    Public Const Trim1_Parameter_of_IfcTrimmedCurve As String = ""
    Public Const Trim2_Cartesian_of_IfcTrimmedCurve As String = ""
    Public Const Trim2_Parameter_of_IfcTrimmedCurve As String = ""

    Public Const TrueNorth_of_IfcGeometricRepresentationContext As String =
        "Direction of the true north, or geographic northing direction, relative to the underlying project coordinate system."

    Public Const TrueNorth_of_IfcGeometricRepresentationSubContext As String = ""
    ''' <summary>
    ''' TypeIdentifier of IfcReference gives an entity name in quotes as an example. Together with
    ''' AttributeIdentifier, InstanceName, InnerReference and ListPositions, it describes a path
    ''' through a model, but this class does not follow any such path.
    ''' </summary>
    Public Const TypeIdentifier_of_IfcReference As String =
        "Optional identifier of the entity or type such as 'IfcMaterialLayerSet'."

    ''' <summary>
    ''' Types of IfcTypeObject names the relationship as "IfcRelDefinedByType" in its text, while
    ''' the constants for that relationship use IfcRelDefinesByType. The text and identifier names
    ''' are independent.
    ''' </summary>
    Public Const Types_of_IfcTypeObject As String =
        "Reference to the relationship IfcRelDefinedByType and thus to those occurrence objects, which are defined by this type."

    ''' <summary>
    ''' U is described identically for the 2D and 3D transformation operators. The name is a single
    ''' letter taken from the attribute, and the descriptions give the only meaning recorded here.
    ''' </summary>
    Public Const U_of_IfcCartesianTransformationOperator2D As String =
        "The list of mutually orthogonal, normalized vectors defining the transformation matrix T."

    Public Const U_of_IfcCartesianTransformationOperator3D As String =
        "The list of mutually orthogonal, normalized vectors defining the transformation matrix T."

    ''' <summary>
    ''' U1 and U2 here, and V1 and V2 in the V/W block, with Usense and Vsense, describe
    ''' IfcRectangularTrimmedSurface. Usense sorts after UserDefined* names, and Vsense sorts after
    ''' WorldCoordinateSystem under the V/W rule.
    ''' </summary>
    Public Const U1_of_IfcRectangularTrimmedSurface As String = "First u parametric value."
    Public Const U2_of_IfcRectangularTrimmedSurface As String = "Second u parametric value."
    ''' <summary>
    ''' UAxes is under U, while VAxes and WAxes of IfcGrid sit in the V/W block. Together with the
    ''' PartOf* entries of IfcGridAxis, they describe which axes belong to which direction of a
    ''' grid.
    ''' </summary>
    Public Const UAxes_of_IfcGrid As String = "List of grid axes defining the first row of grid lines."
    Public Const UClosed_of_IfcBSplineSurface As String = "Indication of whether the surface is closed in the u direction; this is for information only."
    Public Const UDegree_of_IfcBSplineSurface As String = "Algebraic degree of basis functions in u."
    Public Const UKnots_of_IfcBSplineSurfaceWithKnots As String = "The list of the distinct knots in the u parameter direction."

    Public Const UMultiplicities_of_IfcBSplineSurfaceWithKnots As String =
        "The multiplicities of the knots in the u parameter direction."

    ''' <summary>
    ''' Unit has seven entities. The property value entries share a fallback clause naming
    ''' IfcProject, and the others are short. UnitBasis, UnitComponent, Units, UnitsInContext and
    ''' UnitType follow by prefix.
    ''' </summary>
    Public Const Unit_of_IfcDerivedUnitElement As String = "The fixed quantity which is used as the mathematical factor."
    Public Const Unit_of_IfcPhysicalSimpleQuantity As String = "Optional assignment of a unit."
    Public Const Unit_of_IfcPropertyBoundedValue As String =
        "Unit for the upper and lower bound values, if not given, the default value for the measure type is used as defined by the global unit assignment at IfcProject."

    Public Const Unit_of_IfcPropertyEnumeration As String =
        "Unit for the enumerator values, if not given, the default value for the measure type (given by the TYPE of nominal value) is used as defined by the global unit assignment at IfcProject."

    Public Const Unit_of_IfcPropertyListValue As String =
        "Unit for the list values, if not given, the default value for the measure type (given by the TYPE of nominal value) is used as defined by the global unit assignment at IfcProject."

    Public Const Unit_of_IfcPropertySingleValue As String =
        "Unit for the nominal value, if not given, the default value for the measure type (given by the TYPE of nominal value) is used as defined by the global unit assignment at IfcProject."

    Public Const Unit_of_IfcTableColumn As String =
        "The Unit indicates the unit of measure to be used for this column's data."

    Public Const Unit_of_IfcTimeSeries As String = "The unit to be assigned to all values within the time series."
    Public Const UnitBasis_of_IfcAppliedValue As String =
        "The number and unit of measure on which the unit cost is based."

    Public Const UnitComponent_of_IfcMeasureWithUnit As String = "The unit in which the physical quantity is expressed."
    Public Const Units_of_IfcUnitAssignment As String = "Units to be included within a unit assignment."

    Public Const UnitsInContext_of_IfcContext As String =
        "Units globally assigned to measure types used within the context."

    Public Const UnitType_of_IfcDerivedUnit As String =
        "Name of the derived unit chosen from an enumeration of derived unit types for use in IFC models."

    Public Const UnitType_of_IfcNamedUnit As String = "The type of the unit."

    ''' <summary>
    ''' UpdateDate, Status and SubmittedOn of IfcCostSchedule describe its tracking dates and
    ''' status. PredefinedType of IfcCostSchedule is in the PredefinedType run.
    ''' </summary>
    Public Const UpdateDate_of_IfcCostSchedule As String =
        "The date and time that this cost schedule is updated; this allows tracking the schedule history."

    Public Const UpperBoundValue_of_IfcPropertyBoundedValue As String =
        "Upper bound value for the interval defining the property value."

    ''' <summary>
    ''' UpperIndexOnControlPoints gives a lower index of 0 and UpperIndexOnKnots a lower index of 1.
    ''' As a worked case, 5 control points run from 0 to 4, so the upper index is 4, while 4
    ''' distinct knots run from 1 to 4, so the upper index is also 4.
    ''' </summary>
    Public Const UpperIndexOnControlPoints_of_IfcBSplineCurve As String =
        "The upper index on the array of control points; the lower index is 0."

    Public Const UpperIndexOnKnots_of_IfcBSplineCurveWithKnots As String =
        "The upper index on the knot arrays; the lower index is 1."

    ''' <summary>
    ''' URLReference of IfcImageTexture is written with an upper-case "URL". VB identifiers ignore
    ''' case, so a member named UrlReference_of_IfcImageTexture could not coexist with this one.
    ''' </summary>
    Public Const URLReference_of_IfcImageTexture As String =
        "Location, provided as an URI, at which the image texture is electronically published."

    ''' <summary>
    ''' Usage has a construction-resource entry and a physical-complex-quantity entry with unrelated
    ''' meanings. UsageName of IfcComplexProperty, IfcComplexPropertyTemplate and
    ''' IfcPropertyReferenceValue follows.
    ''' </summary>
    Public Const Usage_of_IfcConstructionResource As String =
        "Indicates the work, usage, and times scheduled and completed."

    Public Const Usage_of_IfcPhysicalComplexQuantity As String =
        "Additional indication of a usage type of the quantities that are grouped under this physical complex quantity."

    Public Const UsageName_of_IfcComplexProperty As String =
        "Usage description of the IfcComplexProperty within the property set which references the IfcComplexProperty."

    Public Const UsageName_of_IfcComplexPropertyTemplate As String = ""

    Public Const UsageName_of_IfcPropertyReferenceValue As String =
        "Description of the use of the referenced value within the property."

    Public Const UsedInStyles_of_IfcSurfaceTexture As String = ""

    Public Const Usense_of_IfcRectangularTrimmedSurface As String =
        "Flag to indicate whether the direction of the first parameter of the trimmed surface agrees with or opposes the sense of u in the basis surface."

    ''' <summary>
    ''' User and Owner of IfcAsset, with ResponsiblePerson, describe three roles toward an asset.
    ''' They sort under U, O and R respectively.
    ''' </summary>
    Public Const User_of_IfcAsset As String = "The name of the person or organization that 'uses' the asset."

    ''' <summary>
    ''' The UserDefined* entries each pair with an enumerated attribute whose value must be
    ''' USERDEFINED for them to apply. For example, UserDefinedOperationType of IfcDoor pairs with
    ''' OperationType of IfcDoor. That rule is stated in the text only; nothing here checks it.
    ''' </summary>
    Public Const UserDefinedDataOrigin_of_IfcSchedulingTime As String =
        "Value of the data origin if DataOrigin attribute is USERDEFINED."

    Public Const UserDefinedDataOrigin_of_IfcTimeSeries As String = "Value of the data origin if DataOrigin attribute is USERDEFINED."

    Public Const UserDefinedEventTriggerType_of_IfcEvent As String =
        "A user defined event trigger type, the value of which is asserted when the value of an event trigger type is declared as USERDEFINED."

    Public Const UserDefinedEventTriggerType_of_IfcEventType As String =
        "A user defined event trigger type, the value of which is asserted when the value of an event trigger type is declared as USERDEFINED."

    Public Const UserDefinedGrade_of_IfcConstraint As String =
        "Allows for specification of user defined grade of the constraint beyond the enumeration values (hard, soft, advisory) provided by ConstraintGrade attribute of type IfcConstraintEnum."

    Public Const UserDefinedOperationType_of_IfcDoor As String =
        "Designator for the user defined operation type, shall only be provided, if the value of OperationType is set to USERDEFINED."

    Public Const UserDefinedOperationType_of_IfcDoorType As String =
        "Designator for the user defined operation type, shall only be provided, if the value of OperationType is set to USERDEFINED."

    Public Const UserDefinedPartitioningType_of_IfcWindow As String =
        "Designator for the user defined partitioning type, shall only be provided, if the value of PartitioningType is set to USERDEFINED."

    Public Const UserDefinedPartitioningType_of_IfcWindowType As String =
        "Designator for the user defined partitioning type, shall only be provided, if the value of PartitioningType is set to USERDEFINED."

    Public Const UserDefinedPurpose_of_IfcAddress As String =
        "Allows for specification of user specific purpose of the address beyond the enumeration values provided by Purpose attribute of type IfcAddressTypeEnum."

    Public Const UserDefinedQualifier_of_IfcObjective As String =
        "A user defined value that qualifies the type of objective constraint when ObjectiveQualifier attribute of type IfcObjectiveEnum has value USERDEFINED."

    Public Const UserDefinedRole_of_IfcActorRole As String =
        "Allows for specification of user defined roles beyond the enumeration values provided by Role attribute of type IfcRoleEnum."

    Public Const UserDefinedSequenceType_of_IfcRelSequence As String =
        "Allows for specification of user defined type of the sequence beyond the enumeration values (START_START, START_FINISH, FINISH_START, FINISH_FINISH) provided by SequenceType attribute of type IfcSequenceEnum."

    Public Const UserDefinedTargetView_of_IfcGeometricRepresentationSubContext As String =
        "User defined target view, this attribute value shall be given, if the TargetView attribute is set to USERDEFINED."

    Public Const UserDefinedType_of_IfcDerivedUnit As String = ""

    Public Const UsingCurves_of_IfcCompositeCurveSegment As String =
        "The set of composite curves which use this composite curve segment as a segment."

    ''' <summary>
    ''' UUpper and VUpper of IfcBSplineSurface, like UpperIndexOnControlPoints of the curve,
    ''' describe upper control-point indices. As a worked case, a 4 by 3 control grid indexed from 0
    ''' has UUpper 3 and VUpper 2, assuming the same 0 lower index as the curve.
    ''' </summary>
    Public Const UUpper_of_IfcBSplineSurface As String = "Upper index on control points in u direction."
    Public Const V1_of_IfcRectangularTrimmedSurface As String = "First v parametric value."
    Public Const V2_of_IfcRectangularTrimmedSurface As String = "Second v parametric value."

    Public Const ValidFrom_of_IfcDocumentInformation As String =
        "Date when the document becomes valid."

    Public Const ValidUntil_of_IfcDocumentInformation As String =
        "Date until which the document remains valid."

    ''' <summary>
    ''' WallThickness sorts among the Valid* and Value* entries because of the V/W rule: with V and
    ''' W counted as one letter, "ValidFrom" comes before "WallThickness" (i before l), which comes
    ''' before "ValueComponent" (l before u).
    ''' </summary>
    Public Const WallThickness_of_IfcCircleHollowProfileDef As String = "Thickness of the material, it is the difference between the outer and inner radius."
    Public Const WallThickness_of_IfcCShapeProfileDef As String = "Constant wall thickness of profile (= ts)."
    Public Const WallThickness_of_IfcRectangleHollowProfileDef As String =
        "Thickness of the material."

    Public Const ValueComponent_of_IfcMeasureWithUnit As String =
        "The value of the physical quantity when expressed in the specified units."

    Public Const Values_of_IfcIrregularTimeSeries As String = "The collection of time series values."
    Public Const Values_of_IfcRegularTimeSeries As String = "The collection of time series values."
    Public Const Values_of_IfcStructuralLoadConfiguration As String = "List of load or result values."
    Public Const ValueSource_of_IfcMetric As String = "Reference source for data values."

    ''' <summary>
    ''' WarpingMoment and WarpingStiffness sit between ValueSource and VAxes. With the V/W rule,
    ''' "War" comes after "Val" and before "VAx", since r comes before x.
    ''' </summary>
    Public Const WarpingMoment_of_IfcStructuralLoadSingleForceWarping As String =
        "The warping moment at the point load."

    Public Const WarpingStiffness_of_IfcBoundaryNodeConditionWarping As String =
        "Defines the warping stiffness value."

    Public Const VAxes_of_IfcGrid As String = "List of grid axes defining the second row of grid lines."
    Public Const WAxes_of_IfcGrid As String = "List of grid axes defining the third row of grid lines."
    Public Const VClosed_of_IfcBSplineSurface As String = "Indication of whether the surface is closed in the v direction; this is for information only."
    Public Const VDegree_of_IfcBSplineSurface As String = "Algebraic degree of basis functions in v."

    ''' <summary>
    ''' The Web* entries of the profile definitions use the symbol ts for thickness and r3 for the
    ''' T-profile edge radius. The I-shape entries are prose, as with their flange entries.
    ''' </summary>
    Public Const WebEdgeRadius_of_IfcTShapeProfileDef As String = "Edge radius according the above illustration (= r3)."
    Public Const WebSlope_of_IfcTShapeProfileDef As String = "Slope of web of the profile."
    Public Const WebThickness_of_IfcAsymmetricIShapeProfileDef As String = "Thickness of the web of the I-shape."
    Public Const WebThickness_of_IfcIShapeProfileDef As String = "Thickness of the web of the I-shape."
    Public Const WebThickness_of_IfcTShapeProfileDef As String = "Constant wall thickness of web (= ts)."
    Public Const WebThickness_of_IfcUShapeProfileDef As String = "Constant wall thickness of web (= ts)."
    Public Const WebThickness_of_IfcZShapeProfileDef As String =
        "Constant wall thickness of web, see illustration above (= ts)."

    Public Const WeekdayComponent_of_IfcRecurrencePattern As String = "The weekday name of the specified day in a week."

    ''' <summary>
    ''' Weights and WeightsData are each listed for the rational B-spline curve and surface. The
    ''' surface Weights text says it is built from WeightsData. As a worked case, a 3 by 2 grid of
    ''' control points needs 6 weight values.
    ''' </summary>
    Public Const Weights_of_IfcRationalBSplineCurveWithKnots As String =
        "The array of weights associated with the control points."

    Public Const Weights_of_IfcRationalBSplineSurfaceWithKnots As String =
        "Array (two-dimensional) of weight values constructed from the WeightsData."

    Public Const WeightsData_of_IfcRationalBSplineCurveWithKnots As String = "The supplied values of the weights."

    Public Const WeightsData_of_IfcRationalBSplineSurfaceWithKnots As String =
        "The weights associated with the control points in the rational case."

    ''' <summary>
    ''' WeightValue follows Weights and WeightsData because "weightv" sorts after "weights". Version
    ''' and VersionDate then follow, since under the V/W rule "Ver" comes after "Wei".
    ''' </summary>
    Public Const WeightValue_of_IfcQuantityWeight As String = "Mass measure value of this quantity."

    Public Const Version_of_IfcApplication As String =
        "The version number of this software as specified by the developer of the application."

    ''' <summary>
    ''' Version and VersionDate of IfcLibraryInformation sort together. Description, Location, Name,
    ''' Publisher and HasLibraryReferences of the same entity are under other letters.
    ''' </summary>
    Public Const Version_of_IfcLibraryInformation As String = "Identifier for the library version used for reference."
    Public Const VersionDate_of_IfcLibraryInformation As String = "Date of the referenced version of the library."
    Public Const VertexGeometry_of_IfcVertexPoint As String =
        "The geometric point, which defines the position in geometric space of the vertex."

    Public Const VerticalDatum_of_IfcCoordinateReferenceSystem As String = "Name by which the vertical datum is identified."

    ''' <summary>
    ''' Vertices of IfcTextureMap maps texture coordinates onto a face bound's loop points. MappedTo
    ''' of IfcTextureMap, under M, names the face whose loop those points come from.
    ''' </summary>
    Public Const Vertices_of_IfcTextureMap As String =
        "List of texture coordinate vertices that are applied to the corresponding points of the polyloop defining a face bound."

    ''' <summary>
    ''' Width is described for the C and L profiles with the symbol b and for IfcPixelTexture as a
    ''' pixel count. These entries sit between VerticalDatum and VisibleSegmentLength because the
    ''' V/W rule places "Wid" between "Ver" and "Vis".
    ''' </summary>
    Public Const Width_of_IfcCShapeProfileDef As String = "Profile width, see illustration above (= b)."
    Public Const Width_of_IfcLShapeProfileDef As String = "Leg length, see illustration above (= b)."
    Public Const Width_of_IfcPixelTexture As String = "The number of pixels in width (S) direction."

    ''' <summary>
    ''' VisibleSegmentLength and InvisibleSegmentLength of IfcCurveStyleFontPattern describe one
    ''' dash pattern. As a worked case, visible 3 and invisible 1 repeat every 4 units along the
    ''' curve.
    ''' </summary>
    Public Const VisibleSegmentLength_of_IfcCurveStyleFontPattern As String =
        "The length of the visible segment in the pattern definition."

    ''' <summary>
    ''' VKnots and VMultiplicities mirror UKnots and UMultiplicities for the v direction of
    ''' IfcBSplineSurfaceWithKnots. As a worked case, knots 0, 1, 2 with multiplicities 3, 1, 3 make
    ''' an expanded knot list of 7 values.
    ''' </summary>
    Public Const VKnots_of_IfcBSplineSurfaceWithKnots As String =
        "The list of the distinct knots in the v parameter direction."

    Public Const VMultiplicities_of_IfcBSplineSurfaceWithKnots As String =
        "The multiplicities of the knots in the v parameter direction."

    Public Const Voids_of_IfcAdvancedBrepWithVoids As String = ""

    ''' <summary>
    ''' Voids of IfcFacetedBrepWithVoids describes inner closed shells, while Outer of
    ''' IfcManifoldSolidBrep, under O, describes the outer one. VoidsElements of
    ''' IfcFeatureElementSubtraction follows by prefix but belongs to an unrelated entity.
    ''' </summary>
    Public Const Voids_of_IfcFacetedBrepWithVoids As String =
        "Set of closed shells defining voids within the solid."

    Public Const VoidsElements_of_IfcFeatureElementSubtraction As String =
        "Reference to the Voids Relationship that uses this Opening Element to create a void within an Element."

    ''' <summary>
    ''' VolumeOnRelatedElement and VolumeOnRelatingElement of IfcConnectionVolumeGeometry end the
    ''' Related/Relating geometry pairs. Their texts share the opening clause and differ only in
    ''' which element's local system is named.
    ''' </summary>
    Public Const VolumeOnRelatedElement_of_IfcConnectionVolumeGeometry As String =
        "Volume at which related object overlaps with the relating element, given in the LCS of the related element."

    Public Const VolumeOnRelatingElement_of_IfcConnectionVolumeGeometry As String =
        "Volume at which related object overlaps with the relating element, given in the LCS of the relating element."

    Public Const VolumeValue_of_IfcQuantityVolume As String = "Volume measure value of this quantity."

    ''' <summary>
    ''' WordSpacing and LetterSpacing of IfcTextStyleTextModel describe extra spacing between words
    ''' and between characters. As a worked case, a word spacing of 2 adds 2 length units to each
    ''' gap between words.
    ''' </summary>
    Public Const WordSpacing_of_IfcTextStyleTextModel As String =
        "The length unit indicates an addition to the default space between words."

    ''' <summary>
    ''' WorkingTimes and ExceptionTimes of IfcWorkCalendar describe base and excluded periods. As a
    ''' worked case, working times of Monday to Friday with one excepted Wednesday leave four
    ''' working days that week.
    ''' </summary>
    Public Const WorkingTimes_of_IfcWorkCalendar As String =
        "Set of times periods that are regarded as an initial set-up of working times."

    Public Const WorkMethod_of_IfcTask As String = "The method of work used in carrying out a task."
    Public Const WorkMethod_of_IfcTaskType As String = "The method of work used in carrying out a task."

    ''' <summary>
    ''' WorldCoordinateSystem of IfcGeometricRepresentationContext is followed by the sub-context
    ''' entry. Under the V/W rule, Vsense and VUpper come after these because "Vs" and "VU" sort
    ''' after "Wo".
    ''' </summary>
    Public Const WorldCoordinateSystem_of_IfcGeometricRepresentationContext As String =
        "Establishment of the engineering coordinate system (often referred to as the world coordinate system in CAD) for all representation contexts used by the project."

    Public Const WorldCoordinateSystem_of_IfcGeometricRepresentationSubContext As String = ""

    Public Const Vsense_of_IfcRectangularTrimmedSurface As String =
        "Flag to indicate whether the direction of the second parameter of the trimmed surface agrees with or opposes the sense of v in the basis surface."

    Public Const VUpper_of_IfcBSplineSurface As String = "Upper index on control points in v direction."

    ''' <summary>
    ''' WWWHomePageURL ends the telecom address entries, which also include ElectronicMailAddresses,
    ''' FacsimileNumbers, MessagingIDs, PagerNumber and TelephoneNumbers. It sorts last in the V/W
    ''' block because "WW" comes after "VU".
    ''' </summary>
    Public Const WWWHomePageURL_of_IfcTelecomAddress As String =
        "The world wide web address at which the preliminary page of information for the person or organization can be located."


    ''' <summary>
    ''' XAxisAbscissa and XAxisOrdinate of IfcMapConversion describe the end point of a vector for
    ''' the local x axis. As a worked case, an abscissa of 1 and an ordinate of 0 leave the local x
    ''' axis pointing along easting with no rotation.
    ''' </summary>
    Public Const XAxisAbscissa_of_IfcMapConversion As String =
        "Specifies the value along the easing axis of the end point of a vector indicating the position of the local x axis of the engineering coordinate reference system."


    Public Const XAxisOrdinate_of_IfcMapConversion As String =
        "Specifies the value along the northing axis of the end point of a vector indicating the position of the local x axis of the engineering coordinate reference system."

    ''' <summary>
    ''' XDim, YDim and ZDim of IfcBoundingBox, with Corner, describe a box extending from its
    ''' corner. As a worked case, a corner at (0, 0, 0) with dimensions 2, 3 and 4 spans to (2, 3,
    ''' 4).
    ''' </summary>
    Public Const XDim_of_IfcBoundingBox As String = "Length attribute (measured along the edge parallel to the X Axis)"
    Public Const XDim_of_IfcRectangleProfileDef As String = "The extent of the rectangle in the direction of the x-axis."
    Public Const XLength_of_IfcBlock As String = "The size of the block along the placement X axis."
    Public Const XLength_of_IfcRectangularPyramid As String = "The length of the base measured along the placement X axis."
    Public Const YDim_of_IfcBoundingBox As String = "Width attribute (measured along the edge parallel to the Y Axis)"
    Public Const YDim_of_IfcRectangleProfileDef As String = "The extent of the rectangle in the direction of the y-axis."

    Public Const YDim_of_IfcTrapeziumProfileDef As String =
        "The extent of the distance between the parallel bottom and top lines measured along the implicit y-axis."

    Public Const YLength_of_IfcBlock As String = "The size of the block along the placement Y axis."
    Public Const YLength_of_IfcRectangularPyramid As String = "The length of the base measured along the placement Y axis."
    Public Const Z_of_IfcAxis1Placement As String = "The normalized direction of the local Z axis."
    Public Const ZDim_of_IfcBoundingBox As String = "Height attribute (measured along the edge parallel to the Z Axis)."
    ''' <summary>
    ''' ZLength of IfcBlock is the last constant. XLength and YLength of IfcBlock and
    ''' IfcRectangularPyramid come just before it, so the block's three lengths are split around the
    ''' bounding-box and profile dimensions by alphabetical order.
    ''' </summary>
    Public Const ZLength_of_IfcBlock As String = "The size of the block along the placement Z axis."
End Class
End Namespace
