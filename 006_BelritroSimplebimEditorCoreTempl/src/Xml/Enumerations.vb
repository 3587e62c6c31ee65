Imports System.CodeDom.Compiler
Imports System.Xml.Serialization
Namespace Xml

    '''<remarks/>
    <Serializable(), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum MeasureValuesUnitType

        '''<remarks/>
        AngleMeasure

        '''<remarks/>
        AreaMeasure

        '''<remarks/>
        CountMeasure

        '''<remarks/>
        ElectricCurrentMeasure

        '''<remarks/>
        ForceMeasure

        '''<remarks/>
        LengthMeasure

        '''<remarks/>
        LinearVelocityMeasure

        '''<remarks/>
        MassMeasure

        '''<remarks/>
        MonetaryMeasure

        '''<remarks/>
        OtherMeasure

        '''<remarks/>
        PowerMeasure

        '''<remarks/>
        PressureMeasure

        '''<remarks/>
        SoundPressureMeasure

        '''<remarks/>
        TemperatureMeasure

        '''<remarks/>
        ThermalTransmittanceMeasure

        '''<remarks/>
        TimeMeasure

        '''<remarks/>
        VolumeMeasure

        '''<remarks/>
        VolumetricFlowrateMeasure

        '''<remarks/>
        FrequencyMeasure

        '''<remarks/>
        ElectricVoltageMeasure
    End Enum

    '''<remarks/>
    <Serializable(), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     XmlType(AnonymousType:=True)> _
    Public Enum DefineIfcPropertySetPropertyTypeIfcType

        '''<remarks/>
        IfcBoolean

        '''<remarks/>
        IfcIdentifier

        '''<remarks/>
        IfcInteger

        '''<remarks/>
        IfcLabel

        '''<remarks/>
        IfcLogical

        '''<remarks/>
        IfcReal

        '''<remarks/>
        IfcText

        '''<remarks/>
        IfcAreaMeasure

        '''<remarks/>
        IfcLengthMeasure

        '''<remarks/>
        IfcPositiveLengthMeasure

        '''<remarks/>
        IfcMassMeasure

        '''<remarks/>
        IfcVolumeMeasure

        '''<remarks/>
        IfcAbsorbedDoseMeasure

        '''<remarks/>
        IfcAccelerationMeasure

        '''<remarks/>
        IfcAmountOfSubstanceMeasure

        '''<remarks/>
        IfcAngularVelocityMeasure

        '''<remarks/>
        IfcComplexNumber

        '''<remarks/>
        IfcCompoundPlaneAngleMeasure

        '''<remarks/>
        IfcContextDependentMeasure

        '''<remarks/>
        IfcCountMeasure

        '''<remarks/>
        IfcCurvatureMeasure

        '''<remarks/>
        IfcDescriptiveMeasure

        '''<remarks/>
        IfcDoseEquivalentMeasure

        '''<remarks/>
        IfcDynamicViscosityMeasure

        '''<remarks/>
        IfcElectricCapacitanceMeasure

        '''<remarks/>
        IfcElectricChargeMeasure

        '''<remarks/>
        IfcElectricConductanceMeasure

        '''<remarks/>
        IfcElectricCurrentMeasure

        '''<remarks/>
        IfcElectricResistanceMeasure

        '''<remarks/>
        IfcElectricVoltageMeasure

        '''<remarks/>
        IfcEnergyMeasure

        '''<remarks/>
        IfcForceMeasure

        '''<remarks/>
        IfcFrequencyMeasure

        '''<remarks/>
        IfcHeatFluxDensityMeasure

        '''<remarks/>
        IfcHeatingValueMeasure

        '''<remarks/>
        IfcIlluminanceMeasure

        '''<remarks/>
        IfcInductanceMeasure

        '''<remarks/>
        IfcIntegerCountRateMeasure

        '''<remarks/>
        IfcIonConcentrationMeasure

        '''<remarks/>
        IfcIsothermalMoistureCapacityMeasure

        '''<remarks/>
        IfcKinematicViscosityMeasure

        '''<remarks/>
        IfcLinearForceMeasure

        '''<remarks/>
        IfcLinearMomentMeasure

        '''<remarks/>
        IfcLinearStiffnessMeasure

        '''<remarks/>
        IfcLinearVelocityMeasure

        '''<remarks/>
        IfcLuminousFluxMeasure

        '''<remarks/>
        IfcLuminousIntensityDistributionMeasure

        '''<remarks/>
        IfcLuminousIntensityMeasure

        '''<remarks/>
        IfcMagneticFluxDensityMeasure

        '''<remarks/>
        IfcMagneticFluxMeasure

        '''<remarks/>
        IfcMassDensityMeasure

        '''<remarks/>
        IfcMassFlowRateMeasure

        '''<remarks/>
        IfcMassPerLengthMeasure

        '''<remarks/>
        IfcModulusOfElasticityMeasure

        '''<remarks/>
        IfcModulusOfLinearSubgradeReactionMeasure

        '''<remarks/>
        IfcModulusOfRotationalSubgradeReactionMeasure

        '''<remarks/>
        IfcModulusOfSubgradeReactionMeasure

        '''<remarks/>
        IfcMoistureDiffusivityMeasure

        '''<remarks/>
        IfcMolecularWeightMeasure

        '''<remarks/>
        IfcMomentOfInertiaMeasure

        '''<remarks/>
        IfcMonetaryMeasure

        '''<remarks/>
        IfcNormalisedRatioMeasure

        '''<remarks/>
        IfcNumericMeasure

        '''<remarks/>
        IfcParameterValue

        '''<remarks/>
        IfcPHMeasure

        '''<remarks/>
        IfcPlanarForceMeasure

        '''<remarks/>
        IfcPlaneAngleMeasure

        '''<remarks/>
        IfcPositivePlaneAngleMeasure

        '''<remarks/>
        IfcPositiveRatioMeasure

        '''<remarks/>
        IfcPowerMeasure

        '''<remarks/>
        IfcPressureMeasure

        '''<remarks/>
        IfcRadioActivityMeasure

        '''<remarks/>
        IfcRatioMeasure

        '''<remarks/>
        IfcRotationalFrequencyMeasure

        '''<remarks/>
        IfcRotationalMassMeasure

        '''<remarks/>
        IfcRotationalStiffnessMeasure

        '''<remarks/>
        IfcSectionalAreaIntegralMeasure

        '''<remarks/>
        IfcSectionModulusMeasure

        '''<remarks/>
        IfcShearModulusMeasure

        '''<remarks/>
        IfcSolidAngleMeasure

        '''<remarks/>
        IfcSoundPowerMeasure

        '''<remarks/>
        IfcSoundPressureMeasure

        '''<remarks/>
        IfcSpecificHeatCapacityMeasure

        '''<remarks/>
        IfcTemperatureGradientMeasure

        '''<remarks/>
        IfcThermalAdmittanceMeasure

        '''<remarks/>
        IfcThermalConductivityMeasure

        '''<remarks/>
        IfcThermalExpansionCoefficientMeasure

        '''<remarks/>
        IfcThermalResistanceMeasure

        '''<remarks/>
        IfcThermalTransmittanceMeasure

        '''<remarks/>
        IfcThermodynamicTemperatureMeasure

        '''<remarks/>
        IfcTimeMeasure

        '''<remarks/>
        IfcTimeStamp

        '''<remarks/>
        IfcTorqueMeasure

        '''<remarks/>
        IfcVaporPermeabilityMeasure

        '''<remarks/>
        IfcWarpingConstantMeasure

        '''<remarks/>
        IfcWarpingMomentMeasure

        '''<remarks/>
        IfcVolumetricFlowRateMeasure
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum NumericOperator

        '''<remarks/>
        Exist

        '''<remarks/>
        NotExist

        '''<remarks/>
        Equal

        '''<remarks/>
        NotEqual

        '''<remarks/>
        GreaterThan

        '''<remarks/>
        GreaterThanOrEqualTo

        '''<remarks/>
        LessThan

        '''<remarks/>
        LessThanOrEqualTo
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum StringRequirement

        '''<remarks/>
        Exist

        '''<remarks/>
        NotExist

        '''<remarks/>
        Equal

        '''<remarks/>
        Contains

        '''<remarks/>
        StartsWith

        '''<remarks/>
        EndsWith

        '''<remarks/>
        [Like]

        '''<remarks/>
        Match

        '''<remarks/>
        NotEqual

        '''<remarks/>
        NotContains

        '''<remarks/>
        NotStartsWith

        '''<remarks/>
        NotEndsWith

        '''<remarks/>
        NotLike

        '''<remarks/>
        NotMatch

        '''<remarks/>
        Unique
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum SetOrRemoveMetadataAction

        '''<remarks/>
        AddOrReplace

        '''<remarks/>
        AddIfMissing

        '''<remarks/>
        Remove
    End Enum

    '''<remarks/>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum SetOrRemoveMetadataTarget

        '''<remarks/>
        Identity

        '''<remarks/>
        Classification

        '''<remarks/>
        Group

        '''<remarks/>
        Cube

        '''<remarks/>
        Model

        '''<remarks/>
        ModelView
    End Enum

    '''<remarks/>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum UniqueIdBucketsBucketType

        '''<remarks/>
        ObjectClassName

        '''<remarks/>
        ObjectClassKey
    End Enum

    '''<remarks/>
    <Serializable(), _
     XmlType(IncludeInSchema:=False), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum ItemChoiceType

        '''<remarks/>
        BoolVal

        '''<remarks/>
        DTVal

        '''<remarks/>
        DVal

        '''<remarks/>
        DblVal

        '''<remarks/>
        ExpressionVal

        '''<remarks/>
        IntVal

        '''<remarks/>
        ItemExpressionVal

        '''<remarks/>
        StrVal
    End Enum

    '''<remarks/>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum ItemExpressionValOperation

        '''<remarks/>
        Sum
    End Enum

    '''<remarks/>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum RequirePropertyTargetType

        '''<remarks/>
        [Auto]

        '''<remarks/>
        ObjectClass

        '''<remarks/>
        ObjectGroup
    End Enum


    '''<remarks/>
    <Serializable()> _
    <XmlType(AnonymousType:=True)> _
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum DefineAndAddIfcPropertySetPropertyTargetType
        '''<remarks/>
        [Auto]

        '''<remarks/>
        ObjectClass

        '''<remarks/>
        ObjectGroup

        '''<remarks/>
        ObjectGroupCategory

        '''<remarks/>
        Instance
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum DefineAndAddIfcPropertySetPropertyAggregationType
        '''<remarks/>
        [Single]

        '''<remarks/>
        List

        '''<remarks/>
        ItemValue
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum AddPropertyTargetType
        '''<remarks/>
        [Auto]

        '''<remarks/>
        ObjectClass

        '''<remarks/>
        ObjectGroup

        '''<remarks/>
        ObjectGroupCategory
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum AddPropertyAggregationType
        '''<remarks/>
        [Single]

        '''<remarks/>
        List
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum AddPropertyPropertyType

        '''<remarks/>
        [Date]

        '''<remarks/>
        DateTime

        '''<remarks/>
        Logical

        '''<remarks/>
        [Double]

        '''<remarks/>
        [String]

        '''<remarks/>
        TimeOfDay

        '''<remarks/>
        [Integer]

        '''<remarks/>
        [Boolean]

        '''<remarks/>
        AngleMeasure

        '''<remarks/>
        AreaMeasure

        '''<remarks/>
        CountMeasure

        '''<remarks/>
        ElectricCurrentMeasure

        '''<remarks/>
        ForceMeasure

        '''<remarks/>
        LengthMeasure

        '''<remarks/>
        LinearVelocityMeasure

        '''<remarks/>
        MassMeasure

        '''<remarks/>
        MonetaryMeasure

        '''<remarks/>
        OtherMeasure

        '''<remarks/>
        PowerMeasure

        '''<remarks/>
        PressureMeasure

        '''<remarks/>
        SoundPressureMeasure

        '''<remarks/>
        TemperatureMeasure

        '''<remarks/>
        ThermalTransmittanceMeasure

        '''<remarks/>
        TimeMeasure

        '''<remarks/>
        VolumeMeasure

        '''<remarks/>
        VolumetricFlowrateMeasure

        '''<remarks/>
        FrequencyMeasure

        '''<remarks/>
        ElectricVoltageMeasure
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum ApplyEnrichmentTableTargetType
        '''<remarks/>
        [Auto]

        '''<remarks/>
        ObjectClass

        '''<remarks/>
        ObjectGroup

        '''<remarks/>
        ObjectsInGroup
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum RequirePropertyRequireType
        '''<remarks/>
        MustHaveValue

        '''<remarks/>
        MustNotHaveValue

        '''<remarks/>
        NoRequirement
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum StringOperator
        '''<remarks/>
        Exist

        '''<remarks/>
        NotExist

        '''<remarks/>
        Equal

        '''<remarks/>
        Contains

        '''<remarks/>
        StartsWith

        '''<remarks/>
        EndsWith

        '''<remarks/>
        [Like]

        '''<remarks/>
        Match

        '''<remarks/>
        NotEqual

        '''<remarks/>
        NotContains

        '''<remarks/>
        NotStartsWith

        '''<remarks/>
        NotEndsWith

        '''<remarks/>
        NotLike

        '''<remarks/>
        NotMatch
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum RequireStringPropertyValuesTargetType
        '''<remarks/>
        [Auto]

        '''<remarks/>
        ObjectClass

        '''<remarks/>
        ObjectGroup

        '''<remarks/>
        FirstFoundNamedObject
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum AddOrRemoveIdentityAction
        '''<remarks/>
        Add

        '''<remarks/>
        Remove
    End Enum


    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum AddOrRemoveIdentityTargetType
        '''<remarks/>
        ObjectClass

        '''<remarks/>
        [Property]
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum AddGroupGroupType
        '''<remarks/>
        Manual

        '''<remarks/>
        RuleBased

        '''<remarks/>
        Container

        '''<remarks/>
        Ungrouped
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum LogicalOperator
        '''<remarks/>
        Exist

        '''<remarks/>
        NoExist

        '''<remarks/>
        Equal

        '''<remarks/>
        NotEqual
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum LogicalType
        '''<remarks/>
        [true]

        '''<remarks/>
        [false]

        '''<remarks/>
        unknown
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum DateTimeOperator
        '''<remarks/>
        Exist

        '''<remarks/>
        NotExist

        '''<remarks/>
        Equal

        '''<remarks/>
        NotEqual

        '''<remarks/>
        GreaterThan

        '''<remarks/>
        GreaterThanOrEqualTo

        '''<remarks/>
        LessThan

        '''<remarks/>
        LessThanOrEqualTo

        '''<remarks/>
        SameCalendarWeek

        '''<remarks/>
        SameCalendarMonth

        '''<remarks/>
        SameCalendarQuarter

        '''<remarks/>
        SameCalendarYear

        '''<remarks/>
        SameCalendarDay

        '''<remarks/>
        SameCalendarHour
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum DateOperator
        '''<remarks/>
        Exist

        '''<remarks/>
        NotExist

        '''<remarks/>
        Equal

        '''<remarks/>
        NotEqual

        '''<remarks/>
        GreaterThan

        '''<remarks/>
        GreaterThanOrEqualTo

        '''<remarks/>
        LessThan

        '''<remarks/>
        LessThanOrEqualTo

        '''<remarks/>
        SameCalendarWeek

        '''<remarks/>
        SameCalendarMonth

        '''<remarks/>
        SameCalendarQuarter

        '''<remarks/>
        SameCalendarYear
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum SetPropertyValueTypeAction
        '''<remarks/>
        [Set]

        '''<remarks/>
        SetIfEmpty


        '''<remarks/>
        Remove
    End Enum


    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum RequireObjectsTargetType

        '''<remarks/>
        [Auto]

        '''<remarks/>
        ObjectClass

        '''<remarks/>
        ObjectGroup

        '''<remarks/>
        FirstFoundNamedObject
    End Enum

    '''<remarks/>
    <Serializable()>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    <XmlType(AnonymousType:=True)>
    Public Enum RequireObjectsRequireType

        '''<remarks/>
        MustHaveObjects

        '''<remarks/>
        MustNotHaveObjects

        '''<remarks/>
        NoRequirement

        '''<remarks/>
        MustExist
    End Enum

    '''<remarks/>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <GeneratedCodeAttribute("xsd", "4.7.3081.0")>
    Public Enum DefineIdentitySourceDefinitionLevel

        '''<remarks/>
        [Global]

        '''<remarks/>
        Region

        '''<remarks/>
        Organization

        '''<remarks/>
        Project

        '''<remarks/>
        User

        '''<remarks/>
        Adhoc

        '''<remarks/>
        Other

        '''<remarks/>
        Undefined
    End Enum

    '''<remarks/>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
    Public Enum ObjectQueryItemsLogic

        '''<remarks/>
        [AND]

        '''<remarks/>
        [OR]
    End Enum

End Namespace
