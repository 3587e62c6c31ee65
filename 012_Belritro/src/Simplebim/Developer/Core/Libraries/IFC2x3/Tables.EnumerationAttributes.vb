' Builds a lookup table of owner and attribute name pairs for the IFC2x3 tables. Each pair of
' strings is turned into one key by Identities.GetAttributeIdentityKey and stored with the value
' True. The dictionary therefore works as a set: whether a key is present is what carries meaning,
' and no entry ever holds False. The method is Shared and keeps no state between calls. Every call
' builds a fresh dictionary, so a caller can change the one it receives without affecting other
' callers. To get a match, a lookup must build its key with the same GetAttributeIdentityKey call,
' from the same owner and attribute strings.
Option Strict On
Option Explicit On
Option Infer Off

Imports Belritro.simplebim.Developer.Core

Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Tables

    ''' <summary>
    ''' Gets its result by adding every listed pair, one at a time, to a new dictionary and then
    ''' returning it. Nothing is cached, so each call repeats all the key building and insertion.
    ''' Callers that look keys up often may want to keep the returned instance rather than call this
    ''' for every check. Absence of a key means the pair is not listed. The indexer throws
    ''' KeyNotFoundException for a missing key, so ContainsKey or TryGetValue is the way to test a
    ''' pair.
    ''' </summary>
    Public Shared Function GetEnumerationAttributeDictionary() As Dictionary(Of String, Boolean)

        ' Option Infer Off is set above, so the local needs its full Dictionary(Of String,
        ' Boolean) type written out rather than inferred from the New expression.
        Dim mEnumerationAttributes As Dictionary(Of String, Boolean) = Nothing

        ' No comparer is passed, so keys are compared with the default String equality, which is
        ' ordinal and case sensitive. A key that differs from an added key only in letter case
        ' will not be found.
        mEnumerationAttributes = New Dictionary(Of String, Boolean)

        ' Dictionary.Add throws ArgumentException when the key is already present. If any two
        ' pairs below produce the same key, the whole call fails before the return and the caller
        ' receives no dictionary at all. An entry is added once per attribute, so the three
        ' AsymmetricIShapeProfileDef lines give three separate keys, one each for Shape,
        ' ProfileType and ProfileDef.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("AsymmetricIShapeProfileDef", "Shape"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("AsymmetricIShapeProfileDef", "ProfileType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("AsymmetricIShapeProfileDef", "ProfileDef"), True)
        ' From here, many entries pair an owner name ending in TypeEnum with the attribute
        ' PredefinedType. The owner string is still part of each key, so two lines with the same
        ' attribute name only collide if their owner strings also produce the same key.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcAirTerminalTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcAirToAirHeatRecoveryTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcAlarmTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcAudioVisualApplianceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcBeamTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcBoilerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcBuildingElementProxyTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCableCarrierSegmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCableSegmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcChillerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCoilTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcColumnTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCompressorTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCondenserTypeEnum", "PredefinedType"), True)
        ' One owner can appear with several attributes. IfcConnectionTypeEnum is added once with
        ' TypeIdAxis and once with TypeIdElement, giving two distinct keys whose lookups are
        ' independent of each other.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcConnectionTypeEnum", "TypeIdAxis"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcConnectionTypeEnum", "TypeIdElement"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcConstraintEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcControllerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcConveyorSegmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCooledBeamTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCoolingTowerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCovering", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCrewResourceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcCurtainWallTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDamperTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDistributionChamberElement", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDistributionControlElementTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDistributionFlowElement", "PredefinedType"), True)
        ' IfcDoorStyle is listed with two attributes here. IfcDoorTypeEnum follows with
        ' PredefinedType and DoorOperationType. Matching is by the whole pair, so a lookup of
        ' IfcDoorStyle with PredefinedType finds nothing unless GetAttributeIdentityKey maps it
        ' onto one of the added keys.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDoorStyle", "DoorStyleConstruction"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDoorStyle", "OperationType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDoorTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDoorTypeEnum", "DoorOperationType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDuctFittingTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDuctSegmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcDuctSilencerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricApplianceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricDistributionBoardTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricFlowStorageDeviceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricGeneratorTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricHeaterTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricMotorTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElectricTimeControlTypeEnum", "PredefinedType"), True)
        ' IfcElementAssemblyType here and IfcElementAssemblyTypeEnum on the next line share the
        ' attribute PredefinedType. They stay separate entries only while GetAttributeIdentityKey
        ' keeps the two owner strings distinct. A key function that made them equal would make the
        ' second Add throw.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElementAssemblyType", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElementAssemblyTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcElementCompositionEnum", "CompositionType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcEnergyConversionDeviceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcEvaporativeCoolerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcEvaporatorTypeEnum", "PredefinedType"), True)
        ' Some owners carry no TypeEnum suffix, such as IfcFan. Two of them, FbsmFaces and Voids,
        ' are added on the next two lines with attributes other than PredefinedType. All of these
        ' are stored exactly like the rest, with the value True.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFan", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFaceBasedSurfaceModel", "FbsmFaces"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFacetedBrepWithVoids", "Voids"), True)
        ' IfcFastener and IfcFastenerTypeEnum, like IfcFlowMeter and IfcFlowMeterTypeEnum further
        ' down, list the same attribute under two owner strings. A lookup therefore succeeds for
        ' either owner name, each through its own key.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFastener", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFastenerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFilterTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFireSuppressionTerminalTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowControllerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowFittingTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowInstrumentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowMeter", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowMeterTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowMovingDeviceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowSegmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowStorageDeviceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowTerminalTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFlowTreatmentDeviceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFurnishingElementTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFurnitureTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcFurnitureTypeEnum", "AssemblyPlace"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcGeneralProfileDef", "ProfileDef"), True)
        ' IfcGeometricRepresentationSubContext gets three entries in a row: TargetScale,
        ' TargetView and UserDefinedTargetView. Each attribute has to be checked with its own key,
        ' because no entry stands for the owner as a whole.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcGeometricRepresentationSubContext", "TargetScale"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcGeometricRepresentationSubContext", "TargetView"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcGeometricRepresentationSubContext", "UserDefinedTargetView"), True)
        ' TypePath appears under several owner names ending in Select, here and again at
        ' IfcSpaceProgramIdentifierSelect and IfcStructuralActivityAssignmentSelect. These are
        ' three different keys because the owner strings differ.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcGeometricSetSelect", "TypePath"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcGridTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcHeatExchangerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcHumidifierTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcInterceptorTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcInventoryTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcJunctionBoxTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcLaborResourceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcLampTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcLightDistributionCurveEnum", "LightDistributionCurve"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcLightFixtureTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcMaterialResourceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcMember", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcMemberTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcMotorConnectionTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcOccupantTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcOutletTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPermeableCoveringOperationEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPileTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPipeFittingTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPipeSegmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPlateTypeEnum", "PredefinedType"), True)
        ' ProfileType is listed under IfcPipeFastenerTypeEnum and again under IfcProfileTypeEnum,
        ' as well as under AsymmetricIShapeProfileDef at the top. A lookup of ProfileType alone,
        ' without the right owner, cannot match any of them.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPipeFastenerTypeEnum", "ProfileType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcProfileTypeEnum", "ProfileType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcProjectOrderRecordTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcProtectiveDeviceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPropertySetDefinitionSet", "PropertySetDefinitions"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcPumpTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRailingTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRampFlightTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRampTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRecipientTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcReinforcingElementTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcReinforcingMeshTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcResourceConsumptionEnum", "ResourceConsumption"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRoof", "PredefinedType"), True)
        ' Attribute names vary across the table, for example Role, ResourceConsumption, Condition,
        ' Way and UnitType. Code that assumes PredefinedType is the only attribute stored here
        ' would miss these entries.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRoleEnum", "Role"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcRoofTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSanitaryTerminalTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSensorTypeEnum", "PredefinedType"), True)
        ' IfcSite is added twice, with RefLongitude and RefLatitude as separate keys. Checking one
        ' of the two tells nothing about the other.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSite", "RefLongitude"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSite", "RefLatitude"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSlab", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSlabTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSolidModel", "SweptArea"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSpace", "InteriorOrExteriorSpace"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSpaceProgramIdentifierSelect", "TypePath"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSpaceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStairFlightTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStairTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStructuralActivityAssignmentSelect", "TypePath"), True)
        ' The structural activity entries show two owners with different attributes.
        ' IfcStructuralActivityConditionEnum has Condition, and
        ' IfcStructuralActivityDistributionEnum has both Distribution and DistributionDirection.
        ' That makes three keys in total.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStructuralActivityConditionEnum", "Condition"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStructuralActivityDistributionEnum", "Distribution"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStructuralActivityDistributionEnum", "DistributionDirection"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStructuralMember", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcStructuralSurfaceTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSurfaceReinforcementArea", "Sense"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcSystemFurnitureElementTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTankTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTaskType", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTendonType", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTextPath", "Path"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTransformerTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTransportElementTypeEnum", "PredefinedType"), True)
        ' Trim1 and Trim2 on IfcTrimmedCurve are separate entries. Adding one without the other
        ' would leave the missing attribute out of any presence check.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTrimmedCurve", "Trim1"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTrimmedCurve", "Trim2"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcTubeBundleTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcUnitaryEquipmentTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcUnitEnum", "UnitType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcValveTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcVibrationIsolatorTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcVoidingFeatureTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWallTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWasteTerminalTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWayEnum", "Way"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWindowPanelPositionEnum", "Position"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWindowStyleConstructionEnum", "ConstructionType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWindowStyleOperationEnum", "OperationType"), True)
        ' IfcWindowTypeEnum has two entries, PredefinedType and PartitioningType. The window style
        ' lines just above list their attributes under separate enum owner names, so each of those
        ' owners has its own key.
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWindowTypeEnum", "PredefinedType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcWindowTypeEnum", "PartitioningType"), True)
        mEnumerationAttributes.Add(Identities.GetAttributeIdentityKey("IfcZone", "LongName"), True)

        ' The caller receives the only reference to this new instance. Nothing else in the method
        ' keeps it, so later calls cannot see changes the caller makes to it.
        Return mEnumerationAttributes

    End Function

End Class
End Namespace
