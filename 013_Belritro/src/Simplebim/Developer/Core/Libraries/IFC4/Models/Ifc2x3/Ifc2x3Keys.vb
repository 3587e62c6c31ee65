' Table and column keys that the wrappers in this namespace name, written from their callers.
' A value follows EntityKeys/AttributeKeys: "IFC4:<Entity>" or "IFC2X3:<Entity>" for a table,
' "<schema>:<DeclaringEntity>.<Attribute>" for a column. A key whose entity or attribute the callers
' do not show holds its own name as text.

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Partial Public Class Constants
        ''' <summary>
        ''' Constants mixes table and column keys. A value with no dot after the entity, such as
        ''' STRUCTURALRESULTGROUP, is a table. A value with a dot, such as ISLINEAR, is a column of
        ''' the entity before the dot.
        ''' </summary>
        Public Const ISLINEAR As String = "IFC2X3:IfcStructuralResultGroup.IsLinear"
        ''' <summary>
        ''' The section moduli form four keys, maximum and minimum for each of Y and Z, all on
        ''' IfcStructuralProfileProperties.
        ''' </summary>
        Public Const MAXIMUMSECTIONMODULUSY As String = "IFC2X3:IfcStructuralProfileProperties.MaximumSectionModulusY"
        Public Const MAXIMUMSECTIONMODULUSZ As String = "IFC2X3:IfcStructuralProfileProperties.MaximumSectionModulusZ"
        Public Const MINIMUMSECTIONMODULUSY As String = "IFC2X3:IfcStructuralProfileProperties.MinimumSectionModulusY"
        Public Const MINIMUMSECTIONMODULUSZ As String = "IFC2X3:IfcStructuralProfileProperties.MinimumSectionModulusZ"
        Public Const MOMENTOFINERTIAY As String = "IFC2X3:IfcStructuralProfileProperties.MomentOfInertiaY"
        Public Const MOMENTOFINERTIAYZ As String = "IFC2X3:IfcStructuralProfileProperties.MomentOfInertiaYZ"
        Public Const MOMENTOFINERTIAZ As String = "IFC2X3:IfcStructuralProfileProperties.MomentOfInertiaZ"
        ''' <summary>
        ''' The plastic shape factors are declared on IfcStructuralSteelProfileProperties, not on
        ''' the base profile properties entity that the other section keys name.
        ''' </summary>
        Public Const PLASTICSHAPEFACTORY As String = "IFC2X3:IfcStructuralSteelProfileProperties.PlasticShapeFactorY"
        Public Const PLASTICSHAPEFACTORZ As String = "IFC2X3:IfcStructuralSteelProfileProperties.PlasticShapeFactorZ"
        ''' <summary>
        ''' This key resolves only to IfcStructuralSurfaceMember's column, not to other structural
        ''' types.
        ''' </summary>
        Public Const PREDEFINEDTYPE As String = "IFC2X3:IfcStructuralSurfaceMember.PredefinedType"
        Public Const RESULTFORLOADGROUP As String = "IFC2X3:IfcStructuralResultGroup.ResultForLoadGroup"
        Public Const STRUCTURALPLANARACTIONVARYING As String = "IFC2X3:IfcStructuralPlanarActionVarying"
        Public Const STRUCTURALPOINTACTION As String = "IFC2X3:IfcStructuralPointAction"
        Public Const STRUCTURALPOINTCONNECTION As String = "IFC2X3:IfcStructuralPointConnection"
        Public Const STRUCTURALPOINTREACTION As String = "IFC2X3:IfcStructuralPointReaction"
        Public Const STRUCTURALPROFILEPROPERTIES As String = "IFC2X3:IfcStructuralProfileProperties"
        Public Const STRUCTURALRESULTGROUP As String = "IFC2X3:IfcStructuralResultGroup"
        Public Const STRUCTURALSTEELPROFILEPROPERTIES As String = "IFC2X3:IfcStructuralSteelProfileProperties"
        Public Const STRUCTURALSURFACECONNECTION As String = "IFC2X3:IfcStructuralSurfaceConnection"
        Public Const STRUCTURALSURFACEMEMBER As String = "IFC2X3:IfcStructuralSurfaceMember"
        Public Const STRUCTURALSURFACEMEMBERVARYING As String = "IFC2X3:IfcStructuralSurfaceMemberVarying"
        Public Const STRUCTUREDDIMENSIONCALLOUT As String = "IFC2X3:IfcStructuredDimensionCallout"
        ''' <summary>
        ''' These two keys belong to the planar varying action. Fields.IFC_SUBSEQUENT_APPLIED_LOADS
        ''' and IFC_VARYING_APPLIED_LOAD_LOCATION hold the same attribute names for the linear
        ''' varying action, under different values.
        ''' </summary>
        Public Const SUBSEQUENTAPPLIEDLOADS As String = "IFC2X3:IfcStructuralPlanarActionVarying.SubsequentAppliedLoads"
        ''' <summary>
        ''' Thickness variation is keyed on IfcStructuralSurfaceMemberVarying, the table in
        ''' STRUCTURALSURFACEMEMBERVARYING.
        ''' </summary>
        Public Const SUBSEQUENTTHICKNESS As String = "IFC2X3:IfcStructuralSurfaceMemberVarying.SubsequentThickness"
        Public Const THEORYTYPE As String = "IFC2X3:IfcStructuralResultGroup.TheoryType"
        Public Const TORSIONALCONSTANTX As String = "IFC2X3:IfcStructuralProfileProperties.TorsionalConstantX"
        Public Const TORSIONALSECTIONMODULUS As String = "IFC2X3:IfcStructuralProfileProperties.TorsionalSectionModulus"
        Public Const VARYINGAPPLIEDLOADLOCATION As String = "IFC2X3:IfcStructuralPlanarActionVarying.VaryingAppliedLoadLocation"
        Public Const VARYINGTHICKNESSLOCATION As String = "IFC2X3:IfcStructuralSurfaceMemberVarying.VaryingThicknessLocation"
        Public Const WARPINGCONSTANT As String = "IFC2X3:IfcStructuralProfileProperties.WarpingConstant"
    End Class

    Partial Public Class RelationshipKeys
        ''' <summary>
        ''' Table keys sit at the top of RelationshipKeys, and each table's column keys sit in a
        ''' nested class named with a leading underscore. VB forbids a nested class with the same
        ''' name as a constant of its containing class. Without the underscore,
        ''' _IfcRelAssignsToActor would clash with the IfcRelAssignsToActor constant.
        ''' </summary>
        Public Const IfcRelAssignsTasks As String = "IFC2X3:IfcRelAssignsTasks"
        Public Const IfcRelAssignsToActor As String = "IFC2X3:IfcRelAssignsToActor"
        Public Const IfcRelAssignsToControl As String = "IFC2X3:IfcRelAssignsToControl"
        Public Const IfcRelAssignsToGroup As String = "IFC2X3:IfcRelAssignsToGroup"
        Public Const IfcRelAssignsToProcess As String = "IFC2X3:IfcRelAssignsToProcess"
        Public Const IfcRelAssignsToProduct As String = "IFC2X3:IfcRelAssignsToProduct"
        ''' <summary>
        ''' No nested column class exists for IfcRelAssignsToProjectOrder, so only its table key is
        ''' given.
        ''' </summary>
        Public Const IfcRelAssignsToProjectOrder As String = "IFC2X3:IfcRelAssignsToProjectOrder"
        Public Const IfcRelAssignsToResource As String = "IFC2X3:IfcRelAssignsToResource"
        ''' <summary>
        ''' RelatedObjects is keyed under IfcRelAssociates as its declaring entity. The associates
        ''' subtypes below have nested classes only for their own Relating columns.
        ''' </summary>
        Public Const IfcRelAssociates As String = "IFC2X3:IfcRelAssociates"
        Public Const IfcRelAssociatesAppliedValue As String = "IFC2X3:IfcRelAssociatesAppliedValue"
        Public Const IfcRelAssociatesApproval As String = "IFC2X3:IfcRelAssociatesApproval"
        Public Const IfcRelAssociatesClassification As String = "IFC2X3:IfcRelAssociatesClassification"
        Public Const IfcRelAssociatesConstraint As String = "IFC2X3:IfcRelAssociatesConstraint"
        Public Const IfcRelAssociatesDocument As String = "IFC2X3:IfcRelAssociatesDocument"
        ''' <summary>
        ''' A column key is reached through two names, for example
        ''' RelationshipKeys._IfcRelAssignsTasks.TimeForTask.
        ''' </summary>
        Public Class _IfcRelAssignsTasks
            Public Const TimeForTask As String = "IFC2X3:IfcRelAssignsTasks.TimeForTask"
        End Class
        Public Class _IfcRelAssignsToActor
            Public Const ActingRole As String = "IFC2X3:IfcRelAssignsToActor.ActingRole"
            Public Const RelatingActor As String = "IFC2X3:IfcRelAssignsToActor.RelatingActor"
        End Class
        Public Class _IfcRelAssignsToControl
            Public Const RelatingControl As String = "IFC2X3:IfcRelAssignsToControl.RelatingControl"
        End Class
        Public Class _IfcRelAssignsToGroup
            Public Const RelatingGroup As String = "IFC2X3:IfcRelAssignsToGroup.RelatingGroup"
        End Class
        Public Class _IfcRelAssignsToProcess
            Public Const QuantityInProcess As String = "IFC2X3:IfcRelAssignsToProcess.QuantityInProcess"
            Public Const RelatingProcess As String = "IFC2X3:IfcRelAssignsToProcess.RelatingProcess"
        End Class
        Public Class _IfcRelAssignsToProduct
            Public Const RelatingProduct As String = "IFC2X3:IfcRelAssignsToProduct.RelatingProduct"
        End Class
        Public Class _IfcRelAssignsToResource
            Public Const RelatingResource As String = "IFC2X3:IfcRelAssignsToResource.RelatingResource"
        End Class
        Public Class _IfcRelAssociates
            Public Const RelatedObjects As String = "IFC2X3:IfcRelAssociates.RelatedObjects"
        End Class
        Public Class _IfcRelAssociatesAppliedValue
            Public Const RelatingAppliedValue As String = "IFC2X3:IfcRelAssociatesAppliedValue.RelatingAppliedValue"
        End Class
        Public Class _IfcRelAssociatesApproval
            Public Const RelatingApproval As String = "IFC2X3:IfcRelAssociatesApproval.RelatingApproval"
        End Class
        Public Class _IfcRelAssociatesClassification
            Public Const RelatingClassification As String = "IFC2X3:IfcRelAssociatesClassification.RelatingClassification"
        End Class
        Public Class _IfcRelAssociatesConstraint
            ''' <summary>
            ''' IfcRelAssociatesConstraint is the only associates entity here with two column keys:
            ''' Intent and RelatingConstraint.
            ''' </summary>
            Public Const Intent As String = "IFC2X3:IfcRelAssociatesConstraint.Intent"
            Public Const RelatingConstraint As String = "IFC2X3:IfcRelAssociatesConstraint.RelatingConstraint"
        End Class
        Public Class _IfcRelAssociatesDocument
            Public Const RelatingDocument As String = "IFC2X3:IfcRelAssociatesDocument.RelatingDocument"
        End Class
    End Class

    Partial Public Class Fields
        ''' <summary>
        ''' Constant names use upper-case words joined by underscores. Each value still names the
        ''' entity that declares the attribute, so one key can name a supertype such as
        ''' IfcStructuralActivity or IfcStructuralConnection.
        ''' </summary>
        Public Const IFC_APPLIED_CONDITION As String = "IFC2X3:IfcStructuralConnection.AppliedCondition"
        Public Const IFC_APPLIED_LOAD As String = "IFC2X3:IfcStructuralActivity.AppliedLoad"
        ''' <summary>
        ''' The value is the constant's own name, with no schema prefix or dot. It has neither the
        ''' table form nor the column form that the other keys follow.
        ''' </summary>
        Public Const IFC_CAUSED_BY_REACTION As String = "IFC_CAUSED_BY_REACTION"
        Public Const IFC_DESTABILIZING_LOAD As String = "IFC2X3:IfcStructuralAction.DestabilizingLoad"
        ''' <summary>
        ''' The key Ifc2x3PrivateConstants.CColumnGlobalOrLocal has the same attribute name but a
        ''' different value, because it is declared on IfcAnnotationFillAreaOccurrence.
        ''' </summary>
        Public Const IFC_GLOBAL_OR_LOCAL As String = "IFC2X3:IfcStructuralActivity.GlobalOrLocal"
        Public Const IFC_HAS_RESULTS As String = "IFC2X3:IfcStructuralAnalysisModel.HasResults"
        Public Const IFC_LOADED_BY As String = "IFC2X3:IfcStructuralAnalysisModel.LoadedBy"
        ''' <summary>
        ''' This key resolves only to IfcStructuralLoad.Name. It is not a general Name column.
        ''' </summary>
        Public Const IFC_NAME As String = "IFC2X3:IfcStructuralLoad.Name"
        Public Const IFC_NUMBER_OF_RISER As String = "IFC2X3:IfcStairFlight.NumberOfRiser"
        Public Const IFC_NUMBER_OF_TREADS As String = "IFC2X3:IfcStairFlight.NumberOfTreads"
        Public Const IFC_ORIENTATION_OF_2D_PLANE As String = "IFC2X3:IfcStructuralAnalysisModel.OrientationOf2DPlane"
        ''' <summary>
        ''' This key sits in the same partial class as PredefinedType, which names
        ''' IfcFireSuppressionTerminalType. The two names differ in more than case, so they do not
        ''' clash.
        ''' </summary>
        Public Const IFC_PREDEFINED_TYPE As String = "IFC2X3:IfcStairFlightType.PredefinedType"
        Public Const IFC_PROJECTED_OR_TRUE As String = "IFC2X3:IfcStructuralLinearAction.ProjectedOrTrue"
        Public Const IFC_SUBSEQUENT_APPLIED_LOADS As String = "IFC2X3:IfcStructuralLinearActionVarying.SubsequentAppliedLoads"
        Public Const IFC_VARYING_APPLIED_LOAD_LOCATION As String = "IFC2X3:IfcStructuralLinearActionVarying.VaryingAppliedLoadLocation"
    End Class

    Partial Public Class IDs
        ''' <summary>
        ''' IDs holds table keys at its top and column keys in nested classes named after their
        ''' entities. A top-level constant with the same name as a nested class, such as
        ''' WindowStyle, would clash with it.
        ''' </summary>
        Public Const Window As String = "IFC2X3:IfcWindow"
        Public Const WorkPlan As String = "IFC2X3:IfcWorkPlan"
        Public Const WorkSchedule As String = "IFC2X3:IfcWorkSchedule"
        Public Const Zone As String = "IFC2X3:IfcZone"
        Public Const ZShapeProfileDef As String = "IFC2X3:IfcZShapeProfileDef"
        Public Class WindowLiningProperties
            Public Const FirstMullionOffset As String = "IFC2X3:IfcWindowLiningProperties.FirstMullionOffset"
            Public Const FirstTransomOffset As String = "IFC2X3:IfcWindowLiningProperties.FirstTransomOffset"
            Public Const SecondMullionOffset As String = "IFC2X3:IfcWindowLiningProperties.SecondMullionOffset"
            Public Const SecondTransomOffset As String = "IFC2X3:IfcWindowLiningProperties.SecondTransomOffset"
            ''' <summary>
            ''' ShapeAspectStyle also appears in WindowPanelProperties with a different value. The
            ''' nested class chosen decides which column is named.
            ''' </summary>
            Public Const ShapeAspectStyle As String = "IFC2X3:IfcWindowLiningProperties.ShapeAspectStyle"
        End Class
        Public Class WindowPanelProperties
            Public Const OperationType As String = "IFC2X3:IfcWindowPanelProperties.OperationType"
            Public Const PanelPosition As String = "IFC2X3:IfcWindowPanelProperties.PanelPosition"
            Public Const ShapeAspectStyle As String = "IFC2X3:IfcWindowPanelProperties.ShapeAspectStyle"
        End Class
        Public Class WindowStyle
            Public Const ConstructionType As String = "IFC2X3:IfcWindowStyle.ConstructionType"
            ''' <summary>
            ''' OperationType in WindowPanelProperties names a different entity's column than this
            ''' one.
            ''' </summary>
            Public Const OperationType As String = "IFC2X3:IfcWindowStyle.OperationType"
            Public Const ParameterTakesPrecedence As String = "IFC2X3:IfcWindowStyle.ParameterTakesPrecedence"
            Public Const Sizeable As String = "IFC2X3:IfcWindowStyle.Sizeable"
        End Class
        ''' <summary>
        ''' The WorkPlan and WorkSchedule tables above take their control columns from these keys,
        ''' which are declared on IfcWorkControl.
        ''' </summary>
        Public Class WorkControl
            Public Const CreationDate As String = "IFC2X3:IfcWorkControl.CreationDate"
            Public Const Creators As String = "IFC2X3:IfcWorkControl.Creators"
            Public Const FinishTime As String = "IFC2X3:IfcWorkControl.FinishTime"
            Public Const Identifier As String = "IFC2X3:IfcWorkControl.Identifier"
            Public Const Purpose As String = "IFC2X3:IfcWorkControl.Purpose"
            Public Const StartTime As String = "IFC2X3:IfcWorkControl.StartTime"
            Public Const UserDefinedControlType As String = "IFC2X3:IfcWorkControl.UserDefinedControlType"
            Public Const WorkControlType As String = "IFC2X3:IfcWorkControl.WorkControlType"
        End Class
    End Class

    Partial Public Class Ifc2x3AttributeNames
        ''' <summary>
        ''' Ifc2x3AttributeNames holds only column keys. Their tables, such as IfcLocalTime and the
        ''' IfcMaterial family, have keys in Ifc2x3TableNames.
        ''' </summary>
        Public Const BaseQuantity As String = "IFC2X3:IfcConstructionResource.BaseQuantity"
        Public Const ClassifiedConstraint As String = "IFC2X3:IfcConstraintClassificationRelationship.ClassifiedConstraint"
        Public Const ClassifiedMaterial As String = "IFC2X3:IfcMaterialClassificationRelationship.ClassifiedMaterial"
        Public Const ConversionFactor As String = "IFC2X3:IfcConversionBasedUnit.ConversionFactor"
        ''' <summary>
        ''' IfcLocalTime has five keys: hour, minute and second components, Zone and
        ''' DaylightSavingOffset.
        ''' </summary>
        Public Const DaylightSavingOffset As String = "IFC2X3:IfcLocalTime.DaylightSavingOffset"
        ''' <summary>
        ''' Description and Name here resolve only to IfcConstraintRelationship columns. Other
        ''' entities' Description and Name need their own keys.
        ''' </summary>
        Public Const Description As String = "IFC2X3:IfcConstraintRelationship.Description"
        Public Const DirectionSense As String = "IFC2X3:IfcMaterialLayerSetUsage.DirectionSense"
        Public Const ForLayerSet As String = "IFC2X3:IfcMaterialLayerSetUsage.ForLayerSet"
        Public Const HourComponent As String = "IFC2X3:IfcLocalTime.HourComponent"
        Public Const LayerSetDirection As String = "IFC2X3:IfcMaterialLayerSetUsage.LayerSetDirection"
        Public Const LayerSetName As String = "IFC2X3:IfcMaterialLayerSet.LayerSetName"
        Public Const LogicalAggregator As String = "IFC2X3:IfcConstraintAggregationRelationship.LogicalAggregator"
        Public Const MappingSource As String = "IFC2X3:IfcMappedItem.MappingSource"
        Public Const MappingTarget As String = "IFC2X3:IfcMappedItem.MappingTarget"
        Public Const Material As String = "IFC2X3:IfcMaterialLayer.Material"
        Public Const MaterialClassifications As String = "IFC2X3:IfcMaterialClassificationRelationship.MaterialClassifications"
        Public Const MaterialLayers As String = "IFC2X3:IfcMaterialLayerSet.MaterialLayers"
        Public Const Materials As String = "IFC2X3:IfcMaterialList.Materials"
        Public Const MinuteComponent As String = "IFC2X3:IfcLocalTime.MinuteComponent"
        Public Const Name As String = "IFC2X3:IfcConstraintRelationship.Name"
        Public Const Outer As String = "IFC2X3:IfcManifoldSolidBrep.Outer"
        ''' <summary>
        ''' This key resolves only to IfcControllerType.PredefinedType.
        ''' </summary>
        Public Const PredefinedType As String = "IFC2X3:IfcControllerType.PredefinedType"
        Public Const RelatedClassifications As String = "IFC2X3:IfcConstraintClassificationRelationship.RelatedClassifications"
        Public Const RelatedConstraints As String = "IFC2X3:IfcConstraintRelationship.RelatedConstraints"
        Public Const RelatingConstraint As String = "IFC2X3:IfcConstraintRelationship.RelatingConstraint"
        Public Const RepresentedMaterial As String = "IFC2X3:IfcMaterialDefinitionRepresentation.RepresentedMaterial"
        Public Const ResourceConsumption As String = "IFC2X3:IfcConstructionResource.ResourceConsumption"
        Public Const ResourceGroup As String = "IFC2X3:IfcConstructionResource.ResourceGroup"
        Public Const ResourceIdentifier As String = "IFC2X3:IfcConstructionResource.ResourceIdentifier"
        Public Const SecondComponent As String = "IFC2X3:IfcLocalTime.SecondComponent"
        Public Const Suppliers As String = "IFC2X3:IfcConstructionMaterialResource.Suppliers"
        Public Const UsageRatio As String = "IFC2X3:IfcConstructionMaterialResource.UsageRatio"
        ''' <summary>
        ''' Zone here is the IfcLocalTime.Zone column. It is not the IfcZone table key held in
        ''' IDs.Zone.
        ''' </summary>
        Public Const Zone As String = "IFC2X3:IfcLocalTime.Zone"
    End Class

    Partial Public Class Ifc2x3ColumnNames
        ''' <summary>
        ''' Each constant is named Entity_Attribute, and the part before the underscore matches a
        ''' constant in Ifc2x3TableNames. For example, IfcRelConnectsPorts_RelatedPort belongs to
        ''' the table in Ifc2x3TableNames.IfcRelConnectsPorts.
        ''' </summary>
        Public Const IfcRelAssociatesLibrary_RelatingLibrary As String = "IFC2X3:IfcRelAssociatesLibrary.RelatingLibrary"
        Public Const IfcRelAssociatesMaterial_RelatingMaterial As String = "IFC2X3:IfcRelAssociatesMaterial.RelatingMaterial"
        Public Const IfcRelAssociatesProfileProperties_ProfileSectionLocation As String = "IFC2X3:IfcRelAssociatesProfileProperties.ProfileSectionLocation"
        Public Const IfcRelAssociatesProfileProperties_RelatingProfileProperties As String = "IFC2X3:IfcRelAssociatesProfileProperties.RelatingProfileProperties"
        Public Const IfcRelaxation_InitialStress As String = "IFC2X3:IfcRelaxation.InitialStress"
        Public Const IfcRelaxation_RelaxationValue As String = "IFC2X3:IfcRelaxation.RelaxationValue"
        Public Const IfcRelConnectsElements_ConnectionGeometry As String = "IFC2X3:IfcRelConnectsElements.ConnectionGeometry"
        Public Const IfcRelConnectsElements_RelatedElement As String = "IFC2X3:IfcRelConnectsElements.RelatedElement"
        Public Const IfcRelConnectsElements_RelatingElement As String = "IFC2X3:IfcRelConnectsElements.RelatingElement"
        Public Const IfcRelConnectsPathElements_RelatedConnectionType As String = "IFC2X3:IfcRelConnectsPathElements.RelatedConnectionType"
        Public Const IfcRelConnectsPathElements_RelatingConnectionType As String = "IFC2X3:IfcRelConnectsPathElements.RelatingConnectionType"
        ''' <summary>
        ''' IfcRelConnectsPorts has three column keys: RealizingElement, RelatedPort and
        ''' RelatingPort.
        ''' </summary>
        Public Const IfcRelConnectsPorts_RealizingElement As String = "IFC2X3:IfcRelConnectsPorts.RealizingElement"
        Public Const IfcRelConnectsPorts_RelatedPort As String = "IFC2X3:IfcRelConnectsPorts.RelatedPort"
        Public Const IfcRelConnectsPorts_RelatingPort As String = "IFC2X3:IfcRelConnectsPorts.RelatingPort"
        Public Const IfcRelConnectsPortToElement_RelatedElement As String = "IFC2X3:IfcRelConnectsPortToElement.RelatedElement"
        Public Const IfcRelConnectsPortToElement_RelatingPort As String = "IFC2X3:IfcRelConnectsPortToElement.RelatingPort"
        Public Const IfcRelConnectsStructuralActivity_RelatedStructuralActivity As String = "IFC2X3:IfcRelConnectsStructuralActivity.RelatedStructuralActivity"
        ''' <summary>
        ''' RelatingElement appears under IfcRelConnectsElements, IfcRelConnectsStructuralActivity
        ''' and IfcRelConnectsStructuralElement with three different values. The prefix decides
        ''' which column is named.
        ''' </summary>
        Public Const IfcRelConnectsStructuralActivity_RelatingElement As String = "IFC2X3:IfcRelConnectsStructuralActivity.RelatingElement"
        Public Const IfcRelConnectsStructuralElement_RelatedStructuralMember As String = "IFC2X3:IfcRelConnectsStructuralElement.RelatedStructuralMember"
        Public Const IfcRelConnectsStructuralElement_RelatingElement As String = "IFC2X3:IfcRelConnectsStructuralElement.RelatingElement"
    End Class

    Partial Public Class Ifc2x3PrivateConstants
        ''' <summary>
        ''' Column keys start with CColumn and table keys with CTable. Description, Purpose and
        ''' UserDefinedPurpose are all declared on IfcAddress.
        ''' </summary>
        Public Const CColumnDescription As String = "IFC2X3:IfcAddress.Description"
        Public Const CColumnFillStyleTarget As String = "IFC2X3:IfcAnnotationFillAreaOccurrence.FillStyleTarget"
        Public Const CColumnGlobalOrLocal As String = "IFC2X3:IfcAnnotationFillAreaOccurrence.GlobalOrLocal"
        Public Const CColumnInnerBoundaries As String = "IFC2X3:IfcAnnotationFillArea.InnerBoundaries"
        Public Const CColumnOuterBoundary As String = "IFC2X3:IfcAnnotationFillArea.OuterBoundary"
        ''' <summary>
        ''' This key resolves only to IfcActuatorType.PredefinedType, the column of the table in
        ''' CTableActuatorType.
        ''' </summary>
        Public Const CColumnPredefinedType As String = "IFC2X3:IfcActuatorType.PredefinedType"
        Public Const CColumnPurpose As String = "IFC2X3:IfcAddress.Purpose"
        Public Const CColumnRequestID As String = "IFC2X3:IfcActionRequest.RequestID"
        Public Const CColumnRole As String = "IFC2X3:IfcActorRole.Role"
        Public Const CColumnTheActor As String = "IFC2X3:IfcActor.TheActor"
        Public Const CColumnUserDefinedPurpose As String = "IFC2X3:IfcAddress.UserDefinedPurpose"
        Public Const CColumnUserDefinedRole As String = "IFC2X3:IfcActorRole.UserDefinedRole"
        ''' <summary>
        ''' The constant name drops "Ifc" while the value keeps the full entity name
        ''' Ifc2DCompositeCurve.
        ''' </summary>
        Public Const CTable2DCompositeCurve As String = "IFC2X3:Ifc2DCompositeCurve"
        Public Const CTableActionRequest As String = "IFC2X3:IfcActionRequest"
        Public Const CTableActor As String = "IFC2X3:IfcActor"
        Public Const CTableActorRole As String = "IFC2X3:IfcActorRole"
        Public Const CTableActuatorType As String = "IFC2X3:IfcActuatorType"
        Public Const CTableAirTerminalBoxType As String = "IFC2X3:IfcAirTerminalBoxType"
        Public Const CTableAirTerminalType As String = "IFC2X3:IfcAirTerminalType"
        Public Const CTableAirToAirHeatRecoveryType As String = "IFC2X3:IfcAirToAirHeatRecoveryType"
        Public Const CTableAlarmType As String = "IFC2X3:IfcAlarmType"
        Public Const CTableAngularDimension As String = "IFC2X3:IfcAngularDimension"
        Public Const CTableAnnotation As String = "IFC2X3:IfcAnnotation"
        Public Const CTableAnnotationCurveOccurrence As String = "IFC2X3:IfcAnnotationCurveOccurrence"
        Public Const CTableAnnotationFillArea As String = "IFC2X3:IfcAnnotationFillArea"
        Public Const CTableAnnotationFillAreaOccurrence As String = "IFC2X3:IfcAnnotationFillAreaOccurrence"
    End Class

    Partial Public Class Ifc2x3TableNames
        ''' <summary>
        ''' Each constant name here is the entity name exactly, and each value is "IFC2X3:" followed
        ''' by that name.
        ''' </summary>
        Public Const IfcLocalTime As String = "IFC2X3:IfcLocalTime"
        Public Const IfcLoop As String = "IFC2X3:IfcLoop"
        Public Const IfcLShapeProfileDef As String = "IFC2X3:IfcLShapeProfileDef"
        Public Const IfcMappedItem As String = "IFC2X3:IfcMappedItem"
        Public Const IfcMaterial As String = "IFC2X3:IfcMaterial"
        Public Const IfcMaterialClassificationRelationship As String = "IFC2X3:IfcMaterialClassificationRelationship"
        Public Const IfcMaterialDefinitionRepresentation As String = "IFC2X3:IfcMaterialDefinitionRepresentation"
        Public Const IfcMaterialLayer As String = "IFC2X3:IfcMaterialLayer"
        Public Const IfcMaterialLayerSet As String = "IFC2X3:IfcMaterialLayerSet"
        Public Const IfcMaterialLayerSetUsage As String = "IFC2X3:IfcMaterialLayerSetUsage"
        Public Const IfcMaterialList As String = "IFC2X3:IfcMaterialList"
        Public Const IfcRelAssociatesLibrary As String = "IFC2X3:IfcRelAssociatesLibrary"
        Public Const IfcRelAssociatesMaterial As String = "IFC2X3:IfcRelAssociatesMaterial"
        Public Const IfcRelAssociatesProfileProperties As String = "IFC2X3:IfcRelAssociatesProfileProperties"
        Public Const IfcRelaxation As String = "IFC2X3:IfcRelaxation"
        Public Const IfcRelConnectsElements As String = "IFC2X3:IfcRelConnectsElements"
        Public Const IfcRelConnectsPathElements As String = "IFC2X3:IfcRelConnectsPathElements"
        Public Const IfcRelConnectsPorts As String = "IFC2X3:IfcRelConnectsPorts"
        Public Const IfcRelConnectsPortToElement As String = "IFC2X3:IfcRelConnectsPortToElement"
        Public Const IfcRelConnectsStructuralActivity As String = "IFC2X3:IfcRelConnectsStructuralActivity"
        Public Const IfcRelConnectsStructuralElement As String = "IFC2X3:IfcRelConnectsStructuralElement"
    End Class

    Partial Public Class Ifc2x3Tables
        ''' <summary>
        ''' Constant names drop the "Ifc" that the values keep. Subedge maps to "IFC2X3:IfcSubedge".
        ''' </summary>
        Public Const StyledItem As String = "IFC2X3:IfcStyledItem"
        Public Const StyledRepresentation As String = "IFC2X3:IfcStyledRepresentation"
        Public Const SubContractResource As String = "IFC2X3:IfcSubContractResource"
        Public Const Subedge As String = "IFC2X3:IfcSubedge"
        Public Const SurfaceCurveSweptAreaSolid As String = "IFC2X3:IfcSurfaceCurveSweptAreaSolid"
        Public Const SurfaceOfLinearExtrusion As String = "IFC2X3:IfcSurfaceOfLinearExtrusion"
        Public Const SurfaceOfRevolution As String = "IFC2X3:IfcSurfaceOfRevolution"
        Public Const SurfaceStyle As String = "IFC2X3:IfcSurfaceStyle"
        Public Const SurfaceStyleLighting As String = "IFC2X3:IfcSurfaceStyleLighting"
        Public Const SurfaceStyleRefraction As String = "IFC2X3:IfcSurfaceStyleRefraction"
    End Class

    Partial Public Class Ifc4_Columns
        ''' <summary>
        ''' These values carry the IFC4 prefix even though the namespace is Ifc2x3. The same-named
        ''' Ifc4_Columns in the DataModel namespace is a separate class, because partial parts merge
        ''' only within one namespace. IfcGridAxis is not reachable through this class.
        ''' </summary>
        Public Class IfcGrid
            Public Const UAxes As String = "IFC4:IfcGrid.UAxes"
            Public Const VAxes As String = "IFC4:IfcGrid.VAxes"
            Public Const WAxes As String = "IFC4:IfcGrid.WAxes"
        End Class
    End Class

    Partial Public Class IfcRelDefinesByPropertiesMEM
        ''' <summary>
        ''' In each class ending in MEM, EntityName is the table key and every other constant is a
        ''' column of that same entity.
        ''' </summary>
        Public Const EntityName As String = "IFC2X3:IfcRelDefinesByProperties"
        Public Const RelatingPropertyDefinition As String = "IFC2X3:IfcRelDefinesByProperties.RelatingPropertyDefinition"
    End Class

    Partial Public Class IfcRelDefinesByTypeMEM
        Public Const EntityName As String = "IFC2X3:IfcRelDefinesByType"
        Public Const RelatingType As String = "IFC2X3:IfcRelDefinesByType.RelatingType"
    End Class

    Partial Public Class IfcRelFillsElementMEM
        Public Const EntityName As String = "IFC2X3:IfcRelFillsElement"
        Public Const RelatedBuildingElement As String = "IFC2X3:IfcRelFillsElement.RelatedBuildingElement"
        Public Const RelatingOpeningElement As String = "IFC2X3:IfcRelFillsElement.RelatingOpeningElement"
    End Class

    Partial Public Class IfcRelFlowControlElementsMEM
        Public Const EntityName As String = "IFC2X3:IfcRelFlowControlElements"
        Public Const RelatedControlElements As String = "IFC2X3:IfcRelFlowControlElements.RelatedControlElements"
        Public Const RelatingFlowElement As String = "IFC2X3:IfcRelFlowControlElements.RelatingFlowElement"
    End Class

    Partial Public Class IfcRelInteractionRequirementsMEM
        Public Const EntityName As String = "IFC2X3:IfcRelInteractionRequirements"
        Public Const ImportanceRating As String = "IFC2X3:IfcRelInteractionRequirements.ImportanceRating"
        Public Const LocationOfInteraction As String = "IFC2X3:IfcRelInteractionRequirements.LocationOfInteraction"
        Public Const RelatedSpaceProgram As String = "IFC2X3:IfcRelInteractionRequirements.RelatedSpaceProgram"
        Public Const RelatingSpaceProgram As String = "IFC2X3:IfcRelInteractionRequirements.RelatingSpaceProgram"
    End Class

    Partial Public Class IfcRelNestsMEM
        ''' <summary>
        ''' This class and the two ending in OccupiesSpacesMEM and SchedulesCostItemsMEM hold only
        ''' EntityName, with no column keys.
        ''' </summary>
        Public Const EntityName As String = "IFC2X3:IfcRelNests"
    End Class

    Partial Public Class IfcRelOccupiesSpacesMEM
        Public Const EntityName As String = "IFC2X3:IfcRelOccupiesSpaces"
    End Class

    Partial Public Class IfcRelOverridesPropertiesMEM
        Public Const EntityName As String = "IFC2X3:IfcRelOverridesProperties"
        Public Const OverridingProperties As String = "IFC2X3:IfcRelOverridesProperties.OverridingProperties"
    End Class

    Partial Public Class IfcRelProjectsElementMEM
        Public Const EntityName As String = "IFC2X3:IfcRelProjectsElement"
        Public Const RelatedFeatureElement As String = "IFC2X3:IfcRelProjectsElement.RelatedFeatureElement"
        Public Const RelatingElement As String = "IFC2X3:IfcRelProjectsElement.RelatingElement"
    End Class

    Partial Public Class IfcRelReferencedInSpatialStructureMEM
        Public Const EntityName As String = "IFC2X3:IfcRelReferencedInSpatialStructure"
        Public Const RelatedElements As String = "IFC2X3:IfcRelReferencedInSpatialStructure.RelatedElements"
        ''' <summary>
        ''' RelatedElements and RelatingStructure are the two columns of the
        ''' IfcRelReferencedInSpatialStructure table in EntityName.
        ''' </summary>
        Public Const RelatingStructure As String = "IFC2X3:IfcRelReferencedInSpatialStructure.RelatingStructure"
    End Class

    Partial Public Class IfcRelSchedulesCostItemsMEM
        Public Const EntityName As String = "IFC2X3:IfcRelSchedulesCostItems"
    End Class

    Partial Public Class ReflectionDispatcher
        ''' <summary>
        ''' Face topology keys split across entities: BOUND and ORIENTATION name IfcFaceBound,
        ''' BOUNDS names IfcFace and FACESURFACE and SAMESENSE name IfcFaceSurface.
        ''' </summary>
        Public Const BOUND As String = "IFC2X3:IfcFaceBound.Bound"
        Public Const BOUNDS As String = "IFC2X3:IfcFace.Bounds"
        Public Const FACESURFACE As String = "IFC2X3:IfcFaceSurface.FaceSurface"
        Public Const FBSMFACES As String = "IFC2X3:IfcFaceBasedSurfaceModel.FbsmFaces"
        ''' <summary>
        ''' The value is the schema text alone, matching the part before the colon in every IFC2X3
        ''' key here. A full key needs ":" and the entity appended: IFC2X3 &amp; ":IfcFace" gives
        ''' "IFC2X3:IfcFace".
        ''' </summary>
        Public Const IFC2X3 As String = "IFC2X3"
        ''' <summary>
        ''' This value and the ones that follow without a colon hold their constant's own name as
        ''' text. They match neither the table form nor the column form of the other keys.
        ''' </summary>
        Public Const KDDIR As String = "KDDIR"
        Public Const ORIENTATION As String = "IFC2X3:IfcFaceBound.Orientation"
        Public Const SAMESENSE As String = "IFC2X3:IfcFaceSurface.SameSense"
        Public Const SLFILELOCATION As String = "SLFILELOCATION"
        Public Const TGBYHUJI As String = "TGBYHUJI"
        Public Const VOIDSXXX As String = "VOIDSXXX"
        Public Const YEDESCRIPTION As String = "YEDESCRIPTION"
        Public Const YEINCLUDES As String = "YEINCLUDES"
        Public Const YEINFOCTOFINFO As String = "YEINFOCTOFINFO"
        Public Const YENAME As String = "YENAME"
    End Class

    Partial Public Class Symbol2x3
        ''' <summary>
        ''' Table constants here start with Ifc, while column constants start with ifc or netIfc and
        ''' join entity and attribute with an underscore. Because VB ignores case,
        ''' IfcSanitaryTerminalType and ifcSanitaryTerminalType_PredefinedType stay distinct only
        ''' through the suffix.
        ''' </summary>
        Public Const IfcRightCircularCone As String = "IFC2X3:IfcRightCircularCone"
        Public Const IfcRightCircularCylinder As String = "IFC2X3:IfcRightCircularCylinder"
        Public Const IfcRoof As String = "IFC2X3:IfcRoof"
        Public Const IfcRoundedEdgeFeature As String = "IFC2X3:IfcRoundedEdgeFeature"
        Public Const IfcRoundedRectangleProfileDef As String = "IFC2X3:IfcRoundedRectangleProfileDef"
        Public Const IfcSanitaryTerminalType As String = "IFC2X3:IfcSanitaryTerminalType"
        Public Const ifcSanitaryTerminalType_PredefinedType As String = "IFC2X3:IfcSanitaryTerminalType.PredefinedType"
        Public Const IfcScheduleTimeControl As String = "IFC2X3:IfcScheduleTimeControl"
        Public Const ifcSectionedSpine As String = "IFC2X3:IfcSectionedSpine"
        Public Const ifcSectionedSpine_CrossSectionPositions As String = "IFC2X3:IfcSectionedSpine.CrossSectionPositions"
        Public Const ifcSectionedSpine_CrossSections As String = "IFC2X3:IfcSectionedSpine.CrossSections"
        Public Const ifcSectionedSpine_SpineCurve As String = "IFC2X3:IfcSectionedSpine.SpineCurve"
        Public Const IfcSectionProperties As String = "IFC2X3:IfcSectionProperties"
        Public Const ifcSectionProperties_EndProfile As String = "IFC2X3:IfcSectionProperties.EndProfile"
        Public Const ifcSectionProperties_SectionType As String = "IFC2X3:IfcSectionProperties.SectionType"
        Public Const ifcSectionProperties_StartProfile As String = "IFC2X3:IfcSectionProperties.StartProfile"
        Public Const netIfcRoof_ShapeType As String = "IFC2X3:IfcRoof.ShapeType"
        ''' <summary>
        ''' These four keys name IfcRoot as the declaring entity, so a table such as IfcRoof reads
        ''' its Name, GlobalId, Description and OwnerHistory through them, not through an IfcRoof
        ''' key.
        ''' </summary>
        Public Const netIfcRoot_Description As String = "IFC2X3:IfcRoot.Description"
        Public Const netIfcRoot_GlobalId As String = "IFC2X3:IfcRoot.GlobalId"
        Public Const netIfcRoot_Name As String = "IFC2X3:IfcRoot.Name"
        Public Const netIfcRoot_OwnerHistory As String = "IFC2X3:IfcRoot.OwnerHistory"
        ''' <summary>
        ''' IfcScheduleTimeControl's keys cover four start and finish pairs (actual, early, late and
        ''' schedule), plus Completion, IsCritical and StatusTime.
        ''' </summary>
        Public Const netIfcScheduleTimeControl_ActualFinish As String = "IFC2X3:IfcScheduleTimeControl.ActualFinish"
        Public Const netIfcScheduleTimeControl_ActualStart As String = "IFC2X3:IfcScheduleTimeControl.ActualStart"
        Public Const netIfcScheduleTimeControl_Completion As String = "IFC2X3:IfcScheduleTimeControl.Completion"
        Public Const netIfcScheduleTimeControl_EarlyFinish As String = "IFC2X3:IfcScheduleTimeControl.EarlyFinish"
        Public Const netIfcScheduleTimeControl_EarlyStart As String = "IFC2X3:IfcScheduleTimeControl.EarlyStart"
        Public Const netIfcScheduleTimeControl_IsCritical As String = "IFC2X3:IfcScheduleTimeControl.IsCritical"
        Public Const netIfcScheduleTimeControl_LateFinish As String = "IFC2X3:IfcScheduleTimeControl.LateFinish"
        Public Const netIfcScheduleTimeControl_LateStart As String = "IFC2X3:IfcScheduleTimeControl.LateStart"
        Public Const netIfcScheduleTimeControl_ScheduleFinish As String = "IFC2X3:IfcScheduleTimeControl.ScheduleFinish"
        Public Const netIfcScheduleTimeControl_ScheduleStart As String = "IFC2X3:IfcScheduleTimeControl.ScheduleStart"
        Public Const netIfcScheduleTimeControl_StatusTime As String = "IFC2X3:IfcScheduleTimeControl.StatusTime"
    End Class

    Partial Public Class TableNames
        ''' <summary>
        ''' This part of TableNames uses mixed-case names and the other part uses upper case. VB
        ''' ignores case, so adding IfcCondition here would clash with IFCCONDITION.
        ''' </summary>
        Public Const IfcPropertyBoundedValue As String = "IFC2X3:IfcPropertyBoundedValue"
        Public Const IfcPropertyConstraintRelationship As String = "IFC2X3:IfcPropertyConstraintRelationship"
        Public Const IfcPropertyDependencyRelationship As String = "IFC2X3:IfcPropertyDependencyRelationship"
        Public Const IfcPropertyEnumeratedValue As String = "IFC2X3:IfcPropertyEnumeratedValue"
        Public Const IfcPropertyEnumeration As String = "IFC2X3:IfcPropertyEnumeration"
        Public Const IfcPropertyListValue As String = "IFC2X3:IfcPropertyListValue"
        Public Const IfcPropertyReferenceValue As String = "IFC2X3:IfcPropertyReferenceValue"
        Public Const IfcPropertySet As String = "IFC2X3:IfcPropertySet"
        Public Const IfcPropertySingleValue As String = "IFC2X3:IfcPropertySingleValue"
    End Class

    Partial Public Class TypeFieldNames
        ''' <summary>
        ''' TypeFieldNames holds only columns. DependantProperty, DependingProperty and Expression
        ''' are the three keys of the IfcPropertyDependencyRelationship table in TableNames.
        ''' </summary>
        Public Const DependantProperty As String = "IFC2X3:IfcPropertyDependencyRelationship.DependantProperty"
        Public Const DependingProperty As String = "IFC2X3:IfcPropertyDependencyRelationship.DependingProperty"
        ''' <summary>
        ''' Description and Name are declared on IfcProperty, so each property table listed in
        ''' TableNames reads them through these two keys.
        ''' </summary>
        Public Const Description As String = "IFC2X3:IfcProperty.Description"
        Public Const EnumerationReference As String = "IFC2X3:IfcPropertyEnumeratedValue.EnumerationReference"
        Public Const Expression As String = "IFC2X3:IfcPropertyDependencyRelationship.Expression"
        Public Const HasProperties As String = "IFC2X3:IfcPropertySet.HasProperties"
        Public Const Name As String = "IFC2X3:IfcProperty.Name"
        Public Const PropertyReference As String = "IFC2X3:IfcPropertyReferenceValue.PropertyReference"
        Public Const RelatedProperties As String = "IFC2X3:IfcPropertyConstraintRelationship.RelatedProperties"
        Public Const RelatingConstraint As String = "IFC2X3:IfcPropertyConstraintRelationship.RelatingConstraint"
        ''' <summary>
        ''' Unit resolves only to IfcPropertyBoundedValue's column.
        ''' </summary>
        Public Const Unit As String = "IFC2X3:IfcPropertyBoundedValue.Unit"
        Public Const UsageName As String = "IFC2X3:IfcPropertyReferenceValue.UsageName"
    End Class

End Namespace

Namespace Simplebim.Developer.Core.DataCube.DataModel

    Partial Public Class Ifc4_Columns
        ''' <summary>
        ''' This Ifc4_Columns is a different class from the one in the Ifc2x3 namespace. Callers
        ''' need this namespace imported to reach IfcGridAxis, IfcGridPlacement and the other nested
        ''' classes.
        ''' </summary>
        Public Class IfcGridAxis
            Public Const AxisCurve As String = "IFC4:IfcGridAxis.AxisCurve"
            Public Const AxisTag As String = "IFC4:IfcGridAxis.AxisTag"
            Public Const SameSense As String = "IFC4:IfcGridAxis.SameSense"
        End Class
        Public Class IfcGridPlacement
            ''' <summary>
            ''' The value names IfcPlacement, not IfcGridPlacement, so a lookup with this key goes
            ''' to the IfcPlacement column.
            ''' </summary>
            Public Const PlacementLocation As String = "IFC4:IfcPlacement.Location"
            Public Const PlacementRefDirection As String = "IFC4:IfcGridPlacement.PlacementRefDirection"
        End Class
        Public Class IfcHalfSpaceSolid
            Public Const AgreementFlag As String = "IFC4:IfcHalfSpaceSolid.AgreementFlag"
            Public Const BaseSurface As String = "IFC4:IfcHalfSpaceSolid.BaseSurface"
        End Class
        Public Class IfcHeatExchangerType
            Public Const PredefinedType As String = "IFC4:IfcHeatExchangerType.PredefinedType"
        End Class
        Public Class IfcHumidifierType
            Public Const PredefinedType As String = "IFC4:IfcHumidifierType.PredefinedType"
        End Class
        Public Class IfcHygroscopicMaterialProperties
            ''' <summary>
            ''' These keys carry the IFC2X3 prefix although the holder is Ifc4_Columns. The prefix
            ''' in the value, not the class name, decides which schema's column is named.
            ''' </summary>
            Public Const IsothermalMoistureCapacity As String = "IFC2X3:IfcHygroscopicMaterialProperties.IsothermalMoistureCapacity"
            Public Const LowerVaporResistanceFactor As String = "IFC2X3:IfcHygroscopicMaterialProperties.LowerVaporResistanceFactor"
            Public Const MoistureDiffusivity As String = "IFC2X3:IfcHygroscopicMaterialProperties.MoistureDiffusivity"
            Public Const UpperVaporResistanceFactor As String = "IFC2X3:IfcHygroscopicMaterialProperties.UpperVaporResistanceFactor"
            Public Const VaporPermeability As String = "IFC2X3:IfcHygroscopicMaterialProperties.VaporPermeability"
        End Class
        Public Class IfcImageTexture
            ''' <summary>
            ''' The value spells the attribute URLReference, while the constant is named
            ''' UrlReference. The value is the key text that gets matched.
            ''' </summary>
            Public Const UrlReference As String = "IFC4:IfcImageTexture.URLReference"
        End Class
    End Class

End Namespace
