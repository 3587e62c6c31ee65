Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace simplebim.Developer.Core.Libraries.IFC2x3
''' <summary>
''' DefinedTypes in IFC are specialized Types - defining just the data type of its values.
''' </summary>
Public Class DefinedTypes
    ''' <summary>
    ''' These labels are private, so callers of GetResolvedType compare its result against their own
    ''' literals "DOUBLE", "STRING", "BOOLEAN", "INTEGER" or "LOGICAL". Renaming a value here
    ''' changes what every caller receives.
    ''' </summary>
    Private Const DoubleReal As String = "DOUBLE"
    ''' <summary>
    ''' Returned by GetResolvedType for text-valued names such as IfcLabel and IfcText. It is also
    ''' returned for IfcComplexNumber and IfcMonetaryMeasure, which GetResolvedDataType stores as
    ''' ColumnType.Double instead of ColumnType.String.
    ''' </summary>
    Private Const StringReal As String = "STRING"
    ''' <summary>
    ''' Only IfcBoolean resolves to this label. IfcLogical gets its own LOGICAL label rather than
    ''' sharing this one.
    ''' </summary>
    Private Const BooleanReal As String = "BOOLEAN"
    ''' <summary>
    ''' Given to whole-number names such as IfcInteger and IfcDimensionCount, and to the calendar
    ''' parts IfcDayInMonthNumber, IfcHourInDay, IfcMinuteInHour, IfcMonthInYearNumber and
    ''' IfcYearNumber. It also covers IfcCompoundPlaneAngleMeasure, IfcIntegerCountRateMeasure,
    ''' IfcDaylightSavingHour and IfcTimeStamp. IfcSecondInMinute and IfcCountMeasure are not among
    ''' them and resolve to DOUBLE.
    ''' </summary>
    Private Const IntegerReal As String = "INTEGER"
    ''' <summary>
    ''' Kept apart from BOOLEAN so a caller can tell a logical value from a boolean one. Its column
    ''' counterpart in GetResolvedDataType is ColumnType.Logical.
    ''' </summary>
    Private Const LogicalReal As String = "LOGICAL"

    ''' <summary>
    ''' Every value is the upper-case form of the type name, because the lookups below upper-case
    ''' their input before comparing. A value containing a lower-case letter would never equal the
    ''' upper-cased input, and its Case would be unreachable.
    ''' </summary>
    Public Const IfcAbsorbedDoseMeasure As String = "IFCABSORBEDDOSEMEASURE"
    ''' <summary>
    ''' These constants serve as Case labels in the lookups below, so only their text takes part in
    ''' matching; the constant names themselves do not. Changing a value changes which upper-cased
    ''' input reaches that Case.
    ''' </summary>
    Public Const IfcAccelerationMeasure As String = "IFCACCELERATIONMEASURE"
    Public Const IfcAmountOfSubstanceMeasure As String = "IFCAMOUNTOFSUBSTANCEMEASURE"
    Public Const IfcAngularVelocityMeasure As String = "IFCANGULARVELOCITYMEASURE"
    Public Const IfcAreaMeasure As String = "IFCAREAMEASURE"
    ''' <summary>
    ''' Resolves to text in both lookups, STRING and ColumnType.String.
    ''' </summary>
    Public Const IfcBoxAlignment As String = "IFCBOXALIGNMENT"
    ''' <summary>
    ''' Used by all three lookups. GetPropertySingleValueResolvedType hands it back unchanged, so
    ''' "ifcboolean" comes out as "IFCBOOLEAN".
    ''' </summary>
    Public Const IfcBoolean As String = "IFCBOOLEAN"
    ''' <summary>
    ''' Resolves to STRING in GetResolvedType but to ColumnType.Double in GetResolvedDataType, so
    ''' one lookup's result for this name cannot be inferred from the other's.
    ''' </summary>
    Public Const IfcComplexNumber As String = "IFCCOMPLEXNUMBER"
    ''' <summary>
    ''' Resolves to INTEGER and ColumnType.Integer, unlike IfcPlaneAngleMeasure and
    ''' IfcPositivePlaneAngleMeasure, which resolve to double in both lookups.
    ''' </summary>
    Public Const IfcCompoundPlaneAngleMeasure As String = "IFCCOMPOUNDPLANEANGLEMEASURE"
    Public Const IfcContextDependentMeasure As String = "IFCCONTEXTDEPENDENTMEASURE"
    ''' <summary>
    ''' Counts resolve to double in both lookups, while IfcIntegerCountRateMeasure resolves to
    ''' integer.
    ''' </summary>
    Public Const IfcCountMeasure As String = "IFCCOUNTMEASURE"
    Public Const IfcCurvatureMeasure As String = "IFCCURVATUREMEASURE"
    Public Const IfcDayInMonthNumber As String = "IFCDAYINMONTHNUMBER"
    Public Const IfcDaylightSavingHour As String = "IFCDAYLIGHTSAVINGHOUR"
    Public Const IfcDescriptiveMeasure As String = "IFCDESCRIPTIVEMEASURE"
    Public Const IfcDimensionCount As String = "IFCDIMENSIONCOUNT"
    Public Const IfcDoseEquivalentMeasure As String = "IFCDOSEEQUIVALENTMEASURE"
    Public Const IfcDynamicViscosityMeasure As String = "IFCDYNAMICVISCOSITYMEASURE"
    Public Const IfcElectricCapacitanceMeasure As String = "IFCELECTRICCAPACITANCEMEASURE"
    Public Const IfcElectricChargeMeasure As String = "IFCELECTRICCHARGEMEASURE"
    Public Const IfcElectricConductanceMeasure As String = "IFCELECTRICCONDUCTANCEMEASURE"
    Public Const IfcElectricCurrentMeasure As String = "IFCELECTRICCURRENTMEASURE"
    Public Const IfcElectricResistanceMeasure As String = "IFCELECTRICRESISTANCEMEASURE"
    Public Const IfcElectricVoltageMeasure As String = "IFCELECTRICVOLTAGEMEASURE"
    Public Const IfcEnergyMeasure As String = "IFCENERGYMEASURE"
    Public Const IfcFontStyle As String = "IFCFONTSTYLE"
    Public Const IfcFontVariant As String = "IFCFONTVARIANT"
    Public Const IfcFontWeight As String = "IFCFONTWEIGHT"
    Public Const IfcForceMeasure As String = "IFCFORCEMEASURE"
    Public Const IfcFrequencyMeasure As String = "IFCFREQUENCYMEASURE"
    ''' <summary>
    ''' Identifiers of this kind are handled as text, resolving to STRING and ColumnType.String.
    ''' </summary>
    Public Const IfcGloballyUniqueId As String = "IFCGLOBALLYUNIQUEID"
    Public Const IfcHeatFluxDensityMeasure As String = "IFCHEATFLUXDENSITYMEASURE"
    Public Const IfcHeatingValueMeasure As String = "IFCHEATINGVALUEMEASURE"
    Public Const IfcHourInDay As String = "IFCHOURINDAY"
    Public Const IfcIdentifier As String = "IFCIDENTIFIER"
    Public Const IfcIlluminanceMeasure As String = "IFCILLUMINANCEMEASURE"
    Public Const IfcInductanceMeasure As String = "IFCINDUCTANCEMEASURE"
    ''' <summary>
    ''' For "IfcInteger", GetResolvedType gives "INTEGER" while GetPropertySingleValueResolvedType
    ''' returns "IFCINTEGER", so the two methods give different strings for the same input.
    ''' </summary>
    Public Const IfcInteger As String = "IFCINTEGER"
    Public Const IfcIntegerCountRateMeasure As String = "IFCINTEGERCOUNTRATEMEASURE"
    Public Const IfcIonConcentrationMeasure As String = "IFCIONCONCENTRATIONMEASURE"
    Public Const IfcIsothermalMoistureCapacityMeasure As String = "IFCISOTHERMALMOISTURECAPACITYMEASURE"
    Public Const IfcKinematicViscosityMeasure As String = "IFCKINEMATICVISCOSITYMEASURE"
    ''' <summary>
    ''' One of only four names listed in GetPropertySingleValueResolvedType. Other text names such
    ''' as IfcIdentifier and IfcText are not listed there and reach its Case Else.
    ''' </summary>
    Public Const IfcLabel As String = "IFCLABEL"
    Public Const IfcLengthMeasure As String = "IFCLENGTHMEASURE"
    Public Const IfcLinearForceMeasure As String = "IFCLINEARFORCEMEASURE"
    Public Const IfcLinearMomentMeasure As String = "IFCLINEARMOMENTMEASURE"
    Public Const IfcLinearStiffnessMeasure As String = "IFCLINEARSTIFFNESSMEASURE"
    Public Const IfcLinearVelocityMeasure As String = "IFCLINEARVELOCITYMEASURE"
    ''' <summary>
    ''' The only name that maps to LOGICAL in GetResolvedType and to ColumnType.Logical in
    ''' GetResolvedDataType.
    ''' </summary>
    Public Const IfcLogical As String = "IFCLOGICAL"
    Public Const IfcLuminousFluxMeasure As String = "IFCLUMINOUSFLUXMEASURE"
    Public Const IfcLuminousIntensityDistributionMeasure As String = "IFCLUMINOUSINTENSITYDISTRIBUTIONMEASURE"
    Public Const IfcLuminousIntensityMeasure As String = "IFCLUMINOUSINTENSITYMEASURE"
    Public Const IfcMagneticFluxDensityMeasure As String = "IFCMAGNETICFLUXDENSITYMEASURE"
    Public Const IfcMagneticFluxMeasure As String = "IFCMAGNETICFLUXMEASURE"
    Public Const IfcMassDensityMeasure As String = "IFCMASSDENSITYMEASURE"
    Public Const IfcMassFlowRateMeasure As String = "IFCMASSFLOWRATEMEASURE"
    Public Const IfcMassMeasure As String = "IFCMASSMEASURE"
    Public Const IfcMassPerLengthMeasure As String = "IFCMASSPERLENGTHMEASURE"
    Public Const IfcMinuteInHour As String = "IFCMINUTEINHOUR"
    Public Const IfcModulusOfElasticityMeasure As String = "IFCMODULUSOFELASTICITYMEASURE"
    Public Const IfcModulusOfLinearSubgradeReactionMeasure As String = "IFCMODULUSOFLINEARSUBGRADEREACTIONMEASURE"
    Public Const IfcModulusOfRotationalSubgradeReactionMeasure As String = "IFCMODULUSOFROTATIONALSUBGRADEREACTIONMEASURE"
    Public Const IfcModulusOfSubgradeReactionMeasure As String = "IFCMODULUSOFSUBGRADEREACTIONMEASURE"
    Public Const IfcMoistureDiffusivityMeasure As String = "IFCMOISTUREDIFFUSIVITYMEASURE"
    Public Const IfcMolecularWeightMeasure As String = "IFCMOLECULARWEIGHTMEASURE"
    Public Const IfcMomentOfInertiaMeasure As String = "IFCMOMENTOFINERTIAMEASURE"
    ''' <summary>
    ''' Resolves to STRING in GetResolvedType but to ColumnType.Double in GetResolvedDataType, the
    ''' same split as IfcComplexNumber.
    ''' </summary>
    Public Const IfcMonetaryMeasure As String = "IFCMONETARYMEASURE"
    Public Const IfcMonthInYearNumber As String = "IFCMONTHINYEARNUMBER"
    Public Const IfcNormalisedRatioMeasure As String = "IFCNORMALISEDRATIOMEASURE"
    Public Const IfcNumericMeasure As String = "IFCNUMERICMEASURE"
    ''' <summary>
    ''' The value is "IFCPHMEASURE", so inputs such as "IfcPhMeasure" or "ifcphmeasure" also match
    ''' once they are upper-cased.
    ''' </summary>
    Public Const IfcPHMeasure As String = "IFCPHMEASURE"
    Public Const IfcParameterValue As String = "IFCPARAMETERVALUE"
    Public Const IfcPlanarForceMeasure As String = "IFCPLANARFORCEMEASURE"
    Public Const IfcPlaneAngleMeasure As String = "IFCPLANEANGLEMEASURE"
    Public Const IfcPositiveLengthMeasure As String = "IFCPOSITIVELENGTHMEASURE"
    Public Const IfcPositivePlaneAngleMeasure As String = "IFCPOSITIVEPLANEANGLEMEASURE"
    Public Const IfcPositiveRatioMeasure As String = "IFCPOSITIVERATIOMEASURE"
    Public Const IfcPowerMeasure As String = "IFCPOWERMEASURE"
    Public Const IfcPresentableText As String = "IFCPRESENTABLETEXT"
    Public Const IfcPressureMeasure As String = "IFCPRESSUREMEASURE"
    Public Const IfcRadioActivityMeasure As String = "IFCRADIOACTIVITYMEASURE"
    Public Const IfcRatioMeasure As String = "IFCRATIOMEASURE"
    ''' <summary>
    ''' The only name GetPropertySingleValueResolvedType rewrites to another constant, so "IfcReal"
    ''' gives "IFCTEXT". Both type lookups still resolve it to double.
    ''' </summary>
    Public Const IfcReal As String = "IFCREAL"
    Public Const IfcRotationalFrequencyMeasure As String = "IFCROTATIONALFREQUENCYMEASURE"
    Public Const IfcRotationalMassMeasure As String = "IFCROTATIONALMASSMEASURE"
    Public Const IfcRotationalStiffnessMeasure As String = "IFCROTATIONALSTIFFNESSMEASURE"
    ''' <summary>
    ''' Resolves to double in both lookups, whereas IfcMinuteInHour and IfcHourInDay resolve to
    ''' integer.
    ''' </summary>
    Public Const IfcSecondInMinute As String = "IFCSECONDINMINUTE"
    Public Const IfcSectionModulusMeasure As String = "IFCSECTIONMODULUSMEASURE"
    Public Const IfcSectionalAreaIntegralMeasure As String = "IFCSECTIONALAREAINTEGRALMEASURE"
    Public Const IfcShearModulusMeasure As String = "IFCSHEARMODULUSMEASURE"
    Public Const IfcSolidAngleMeasure As String = "IFCSOLIDANGLEMEASURE"
    Public Const IfcSoundPowerMeasure As String = "IFCSOUNDPOWERMEASURE"
    Public Const IfcSoundPressureMeasure As String = "IFCSOUNDPRESSUREMEASURE"
    Public Const IfcSpecificHeatCapacityMeasure As String = "IFCSPECIFICHEATCAPACITYMEASURE"
    Public Const IfcSpecularExponent As String = "IFCSPECULAREXPONENT"
    Public Const IfcSpecularRoughness As String = "IFCSPECULARROUGHNESS"
    Public Const IfcTemperatureGradientMeasure As String = "IFCTEMPERATUREGRADIENTMEASURE"
    ''' <summary>
    ''' Besides its own STRING result, this is the value GetPropertySingleValueResolvedType returns
    ''' for IfcReal. A caller of that method therefore gets "IFCTEXT" for both "IfcText" and
    ''' "IfcReal".
    ''' </summary>
    Public Const IfcText As String = "IFCTEXT"
    Public Const IfcTextAlignment As String = "IFCTEXTALIGNMENT"
    Public Const IfcTextDecoration As String = "IFCTEXTDECORATION"
    Public Const IfcTextFontName As String = "IFCTEXTFONTNAME"
    Public Const IfcTextTransformation As String = "IFCTEXTTRANSFORMATION"
    Public Const IfcThermalAdmittanceMeasure As String = "IFCTHERMALADMITTANCEMEASURE"
    Public Const IfcThermalConductivityMeasure As String = "IFCTHERMALCONDUCTIVITYMEASURE"
    Public Const IfcThermalExpansionCoefficientMeasure As String = "IFCTHERMALEXPANSIONCOEFFICIENTMEASURE"
    Public Const IfcThermalResistanceMeasure As String = "IFCTHERMALRESISTANCEMEASURE"
    Public Const IfcThermalTransmittanceMeasure As String = "IFCTHERMALTRANSMITTANCEMEASURE"
    Public Const IfcThermodynamicTemperatureMeasure As String = "IFCTHERMODYNAMICTEMPERATUREMEASURE"
    Public Const IfcTimeMeasure As String = "IFCTIMEMEASURE"
    ''' <summary>
    ''' Resolves to INTEGER and ColumnType.Integer, so time stamps are handled as whole numbers
    ''' rather than as text.
    ''' </summary>
    Public Const IfcTimeStamp As String = "IFCTIMESTAMP"
    Public Const IfcTorqueMeasure As String = "IFCTORQUEMEASURE"
    Public Const IfcVaporPermeabilityMeasure As String = "IFCVAPORPERMEABILITYMEASURE"
    Public Const IfcVolumeMeasure As String = "IFCVOLUMEMEASURE"
    Public Const IfcVolumetricFlowRateMeasure As String = "IFCVOLUMETRICFLOWRATEMEASURE"
    Public Const IfcWarpingConstantMeasure As String = "IFCWARPINGCONSTANTMEASURE"
    Public Const IfcWarpingMomentMeasure As String = "IFCWARPINGMOMENTMEASURE"
    ''' <summary>
    ''' A constant with no matching Case falls through both lookups. GetResolvedType then returns
    ''' the input unchanged, and GetResolvedDataType returns ColumnType.Unknown.
    ''' </summary>
    Public Const IfcYearNumber As String = "IFCYEARNUMBER"

    ''' <summary>
    ''' The constructor is private and every member is Shared, so the class is used only through its
    ''' type name and never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Resolves a defined-type name to the label of its underlying value type, whatever the casing
    ''' of the input. For example, "IfcLengthMeasure" gives "DOUBLE" and "ifclabel" gives "STRING".
    ''' An unknown name comes back exactly as passed in.
    ''' </summary>
    Public Shared Function GetResolvedType(ByVal item As String) As String

        ' Nothing is not accepted: calling ToUpperInvariant on Nothing raises NullReferenceException.
        ' The casing rules do not depend on the current culture, and the input is not trimmed. A name
        ' with surrounding spaces therefore matches no Case and falls through to the final Return.
        Select Case item.ToUpperInvariant
            ' Cases are tested top to bottom and the first match returns. If two constants ever
            ' shared a value, only the earlier Case would be reached.
            Case IfcAbsorbedDoseMeasure : Return DoubleReal
            ' Each Case uses the single-line form, where the colon separates the label from its
            ' Return, so the function exits at the first matching label.
            Case IfcAccelerationMeasure : Return DoubleReal
            Case IfcAmountOfSubstanceMeasure : Return DoubleReal
            Case IfcAngularVelocityMeasure : Return DoubleReal
            Case IfcAreaMeasure : Return DoubleReal
            ' Alignment names are text values, hence STRING.
            Case IfcBoxAlignment : Return StringReal

            ' Returns BOOLEAN only for IfcBoolean. IfcLogical further down returns LOGICAL
            ' instead.
            Case IfcBoolean : Return BooleanReal
            ' Returns STRING, while GetResolvedDataType gives ColumnType.Double for the same name.
            Case IfcComplexNumber : Return StringReal
            ' INTEGER here, unlike the plain plane-angle measures, which return DOUBLE.
            Case IfcCompoundPlaneAngleMeasure : Return IntegerReal
            Case IfcContextDependentMeasure : Return DoubleReal
            ' A count measure returns DOUBLE, not INTEGER. Among the count names only
            ' IfcIntegerCountRateMeasure returns INTEGER.
            Case IfcCountMeasure : Return DoubleReal
            Case IfcCurvatureMeasure : Return DoubleReal
            ' Calendar number parts return INTEGER, and IfcYearNumber at the end of the table
            ' follows the same rule.
            Case IfcDayInMonthNumber : Return IntegerReal
            Case IfcDaylightSavingHour : Return IntegerReal
            Case IfcDescriptiveMeasure : Return StringReal
            Case IfcDimensionCount : Return IntegerReal
            Case IfcDoseEquivalentMeasure : Return DoubleReal
            Case IfcDynamicViscosityMeasure : Return DoubleReal
            Case IfcElectricCapacitanceMeasure : Return DoubleReal
            Case IfcElectricChargeMeasure : Return DoubleReal
            Case IfcElectricConductanceMeasure : Return DoubleReal
            Case IfcElectricCurrentMeasure : Return DoubleReal
            Case IfcElectricResistanceMeasure : Return DoubleReal
            Case IfcElectricVoltageMeasure : Return DoubleReal
            Case IfcEnergyMeasure : Return DoubleReal
            Case IfcFontStyle : Return StringReal
            Case IfcFontVariant : Return StringReal
            Case IfcFontWeight : Return StringReal
            Case IfcForceMeasure : Return DoubleReal
            Case IfcFrequencyMeasure : Return DoubleReal
            ' GUID names return STRING.
            Case IfcGloballyUniqueId : Return StringReal
            Case IfcHeatFluxDensityMeasure : Return DoubleReal
            Case IfcHeatingValueMeasure : Return DoubleReal
            Case IfcHourInDay : Return IntegerReal
            Case IfcIdentifier : Return StringReal
            Case IfcIlluminanceMeasure : Return DoubleReal
            Case IfcInductanceMeasure : Return DoubleReal
            ' Input such as "ifcinteger" upper-cases to "IFCINTEGER" and returns INTEGER.
            Case IfcInteger : Return IntegerReal
            ' INTEGER here even though the name ends in Measure, while most measures in this table
            ' resolve to DOUBLE.
            Case IfcIntegerCountRateMeasure : Return IntegerReal
            Case IfcIonConcentrationMeasure : Return DoubleReal
            Case IfcIsothermalMoistureCapacityMeasure : Return DoubleReal
            Case IfcKinematicViscosityMeasure : Return DoubleReal
            Case IfcLabel : Return StringReal
            Case IfcLengthMeasure : Return DoubleReal
            Case IfcLinearForceMeasure : Return DoubleReal
            Case IfcLinearMomentMeasure : Return DoubleReal
            Case IfcLinearStiffnessMeasure : Return DoubleReal
            Case IfcLinearVelocityMeasure : Return DoubleReal
            ' The only Case returning LOGICAL.
            Case IfcLogical : Return LogicalReal
            Case IfcLuminousFluxMeasure : Return DoubleReal
            Case IfcLuminousIntensityDistributionMeasure : Return DoubleReal
            Case IfcLuminousIntensityMeasure : Return DoubleReal
            Case IfcMagneticFluxDensityMeasure : Return DoubleReal
            Case IfcMagneticFluxMeasure : Return DoubleReal
            Case IfcMassDensityMeasure : Return DoubleReal
            Case IfcMassFlowRateMeasure : Return DoubleReal
            Case IfcMassMeasure : Return DoubleReal
            Case IfcMassPerLengthMeasure : Return DoubleReal
            Case IfcMinuteInHour : Return IntegerReal
            Case IfcModulusOfElasticityMeasure : Return DoubleReal
            Case IfcModulusOfLinearSubgradeReactionMeasure : Return DoubleReal
            Case IfcModulusOfRotationalSubgradeReactionMeasure : Return DoubleReal
            Case IfcModulusOfSubgradeReactionMeasure : Return DoubleReal
            Case IfcMoistureDiffusivityMeasure : Return DoubleReal
            Case IfcMolecularWeightMeasure : Return DoubleReal
            Case IfcMomentOfInertiaMeasure : Return DoubleReal
            ' Returns STRING, whereas GetResolvedDataType returns ColumnType.Double for this name.
            Case IfcMonetaryMeasure : Return StringReal
            Case IfcMonthInYearNumber : Return IntegerReal
            Case IfcNormalisedRatioMeasure : Return DoubleReal
            Case IfcNumericMeasure : Return DoubleReal
            Case IfcPHMeasure : Return DoubleReal
            Case IfcParameterValue : Return DoubleReal
            Case IfcPlanarForceMeasure : Return DoubleReal
            Case IfcPlaneAngleMeasure : Return DoubleReal
            Case IfcPositiveLengthMeasure : Return DoubleReal
            Case IfcPositivePlaneAngleMeasure : Return DoubleReal
            Case IfcPositiveRatioMeasure : Return DoubleReal
            Case IfcPowerMeasure : Return DoubleReal
            Case IfcPresentableText : Return StringReal
            Case IfcPressureMeasure : Return DoubleReal
            Case IfcRadioActivityMeasure : Return DoubleReal
            Case IfcRatioMeasure : Return DoubleReal
            ' Returns DOUBLE, but GetPropertySingleValueResolvedType maps the same input to
            ' "IFCTEXT", so the two methods cannot stand in for each other for real values.
            Case IfcReal : Return DoubleReal
            Case IfcRotationalFrequencyMeasure : Return DoubleReal
            Case IfcRotationalMassMeasure : Return DoubleReal
            Case IfcRotationalStiffnessMeasure : Return DoubleReal
            ' DOUBLE, while the nearby IfcMinuteInHour and IfcHourInDay cases return INTEGER.
            Case IfcSecondInMinute : Return DoubleReal
            Case IfcSectionModulusMeasure : Return DoubleReal
            Case IfcSectionalAreaIntegralMeasure : Return DoubleReal
            Case IfcShearModulusMeasure : Return DoubleReal
            Case IfcSolidAngleMeasure : Return DoubleReal
            Case IfcSoundPowerMeasure : Return DoubleReal
            Case IfcSoundPressureMeasure : Return DoubleReal
            Case IfcSpecificHeatCapacityMeasure : Return DoubleReal
            Case IfcSpecularExponent : Return DoubleReal
            Case IfcSpecularRoughness : Return DoubleReal
            Case IfcTemperatureGradientMeasure : Return DoubleReal
            ' The text names from here through IfcTextTransformation all return STRING.
            Case IfcText : Return StringReal
            Case IfcTextAlignment : Return StringReal
            Case IfcTextDecoration : Return StringReal
            Case IfcTextFontName : Return StringReal
            Case IfcTextTransformation : Return StringReal
            Case IfcThermalAdmittanceMeasure : Return DoubleReal
            Case IfcThermalConductivityMeasure : Return DoubleReal
            Case IfcThermalExpansionCoefficientMeasure : Return DoubleReal
            Case IfcThermalResistanceMeasure : Return DoubleReal
            Case IfcThermalTransmittanceMeasure : Return DoubleReal
            Case IfcThermodynamicTemperatureMeasure : Return DoubleReal
            Case IfcTimeMeasure : Return DoubleReal
            ' Time stamps return INTEGER.
            Case IfcTimeStamp : Return IntegerReal
            Case IfcTorqueMeasure : Return DoubleReal
            Case IfcVaporPermeabilityMeasure : Return DoubleReal
            Case IfcVolumeMeasure : Return DoubleReal
            Case IfcVolumetricFlowRateMeasure : Return DoubleReal
            Case IfcWarpingConstantMeasure : Return DoubleReal
            Case IfcWarpingMomentMeasure : Return DoubleReal
            ' The last Case. Any name not matched above leaves the Select and reaches the final
            ' Return.
            Case IfcYearNumber : Return IntegerReal
        End Select

        ' The input keeps its original casing here, unlike the Case Else in
        ' GetPropertySingleValueResolvedType, which upper-cases it. An input that is itself
        ' "DOUBLE" or "STRING" returns unchanged, so the result alone does not show whether a
        ' lookup matched.
        Return item
    End Function

    ''' <summary>
    ''' Resolves a defined-type name to the column type used to store its values, again regardless
    ''' of input casing. For example, "IfcLengthMeasure" gives ColumnType.Double and "IfcLabel"
    ''' gives ColumnType.String. This table is written out separately from the one in
    ''' GetResolvedType. Adding or changing a case in one does not affect the other, so both need
    ''' editing when a constant is added. The two do not return corresponding types for every name.
    ''' </summary>
    Public Shared Function GetResolvedDataType(ByVal item As String) As ColumnType

        ' As in GetResolvedType, Nothing raises NullReferenceException on ToUpperInvariant, and
        ' untrimmed names fall through to Undefined.
        Select Case item.ToUpperInvariant
            ' The Cases follow the same order as in GetResolvedType, so the two tables can be
            ' compared row by row. Because the labels are distinct, the order has no effect on the
            ' result.
            Case IfcAbsorbedDoseMeasure : Return ColumnType.Double
            Case IfcAccelerationMeasure : Return ColumnType.Double
            Case IfcAmountOfSubstanceMeasure : Return ColumnType.Double
            Case IfcAngularVelocityMeasure : Return ColumnType.Double
            Case IfcAreaMeasure : Return ColumnType.Double
            ' ColumnType.String, matching STRING in GetResolvedType.
            Case IfcBoxAlignment : Return ColumnType.String

            ' Boolean and logical values get separate column types, ColumnType.Boolean here and
            ' ColumnType.Logical for IfcLogical.
            Case IfcBoolean : Return ColumnType.Boolean
            ' ColumnType.Double, although GetResolvedType gives STRING for this name.
            Case IfcComplexNumber : Return ColumnType.Double
            ' ColumnType.Integer, the same as INTEGER in GetResolvedType.
            Case IfcCompoundPlaneAngleMeasure : Return ColumnType.Integer
            Case IfcContextDependentMeasure : Return ColumnType.Double
            Case IfcCountMeasure : Return ColumnType.Double
            Case IfcCurvatureMeasure : Return ColumnType.Double
            Case IfcDayInMonthNumber : Return ColumnType.Integer
            Case IfcDaylightSavingHour : Return ColumnType.Integer
            Case IfcDescriptiveMeasure : Return ColumnType.String
            Case IfcDimensionCount : Return ColumnType.Integer
            Case IfcDoseEquivalentMeasure : Return ColumnType.Double
            Case IfcDynamicViscosityMeasure : Return ColumnType.Double
            Case IfcElectricCapacitanceMeasure : Return ColumnType.Double
            Case IfcElectricChargeMeasure : Return ColumnType.Double
            Case IfcElectricConductanceMeasure : Return ColumnType.Double
            Case IfcElectricCurrentMeasure : Return ColumnType.Double
            Case IfcElectricResistanceMeasure : Return ColumnType.Double
            Case IfcElectricVoltageMeasure : Return ColumnType.Double
            Case IfcEnergyMeasure : Return ColumnType.Double
            Case IfcFontStyle : Return ColumnType.String
            Case IfcFontVariant : Return ColumnType.String
            Case IfcFontWeight : Return ColumnType.String
            Case IfcForceMeasure : Return ColumnType.Double
            Case IfcFrequencyMeasure : Return ColumnType.Double
            Case IfcGloballyUniqueId : Return ColumnType.String
            Case IfcHeatFluxDensityMeasure : Return ColumnType.Double
            Case IfcHeatingValueMeasure : Return ColumnType.Double
            Case IfcHourInDay : Return ColumnType.Integer
            Case IfcIdentifier : Return ColumnType.String
            Case IfcIlluminanceMeasure : Return ColumnType.Double
            Case IfcInductanceMeasure : Return ColumnType.Double
            ' For example, "IfcInteger" upper-cases to "IFCINTEGER" and returns
            ' ColumnType.Integer.
            Case IfcInteger : Return ColumnType.Integer
            Case IfcIntegerCountRateMeasure : Return ColumnType.Integer
            Case IfcIonConcentrationMeasure : Return ColumnType.Double
            Case IfcIsothermalMoistureCapacityMeasure : Return ColumnType.Double
            Case IfcKinematicViscosityMeasure : Return ColumnType.Double
            Case IfcLabel : Return ColumnType.String
            Case IfcLengthMeasure : Return ColumnType.Double
            Case IfcLinearForceMeasure : Return ColumnType.Double
            Case IfcLinearMomentMeasure : Return ColumnType.Double
            Case IfcLinearStiffnessMeasure : Return ColumnType.Double
            Case IfcLinearVelocityMeasure : Return ColumnType.Double
            ' ColumnType.Logical is returned only for this name.
            Case IfcLogical : Return ColumnType.Logical
            Case IfcLuminousFluxMeasure : Return ColumnType.Double
            Case IfcLuminousIntensityDistributionMeasure : Return ColumnType.Double
            Case IfcLuminousIntensityMeasure : Return ColumnType.Double
            Case IfcMagneticFluxDensityMeasure : Return ColumnType.Double
            Case IfcMagneticFluxMeasure : Return ColumnType.Double
            Case IfcMassDensityMeasure : Return ColumnType.Double
            Case IfcMassFlowRateMeasure : Return ColumnType.Double
            Case IfcMassMeasure : Return ColumnType.Double
            Case IfcMassPerLengthMeasure : Return ColumnType.Double
            Case IfcMinuteInHour : Return ColumnType.Integer
            Case IfcModulusOfElasticityMeasure : Return ColumnType.Double
            Case IfcModulusOfLinearSubgradeReactionMeasure : Return ColumnType.Double
            Case IfcModulusOfRotationalSubgradeReactionMeasure : Return ColumnType.Double
            Case IfcModulusOfSubgradeReactionMeasure : Return ColumnType.Double
            Case IfcMoistureDiffusivityMeasure : Return ColumnType.Double
            Case IfcMolecularWeightMeasure : Return ColumnType.Double
            Case IfcMomentOfInertiaMeasure : Return ColumnType.Double
            ' ColumnType.Double, whereas GetResolvedType returns STRING for this name.
            Case IfcMonetaryMeasure : Return ColumnType.Double
            Case IfcMonthInYearNumber : Return ColumnType.Integer
            Case IfcNormalisedRatioMeasure : Return ColumnType.Double
            Case IfcNumericMeasure : Return ColumnType.Double
            Case IfcPHMeasure : Return ColumnType.Double
            Case IfcParameterValue : Return ColumnType.Double
            Case IfcPlanarForceMeasure : Return ColumnType.Double
            Case IfcPlaneAngleMeasure : Return ColumnType.Double
            Case IfcPositiveLengthMeasure : Return ColumnType.Double
            Case IfcPositivePlaneAngleMeasure : Return ColumnType.Double
            Case IfcPositiveRatioMeasure : Return ColumnType.Double
            Case IfcPowerMeasure : Return ColumnType.Double
            Case IfcPresentableText : Return ColumnType.String
            Case IfcPressureMeasure : Return ColumnType.Double
            Case IfcRadioActivityMeasure : Return ColumnType.Double
            Case IfcRatioMeasure : Return ColumnType.Double

            ' The blank lines around this Case do not change matching, and "ifcreal" resolves to
            ' ColumnType.Double.
            Case IfcReal : Return ColumnType.Double

            Case IfcRotationalFrequencyMeasure : Return ColumnType.Double
            Case IfcRotationalMassMeasure : Return ColumnType.Double
            Case IfcRotationalStiffnessMeasure : Return ColumnType.Double
            ' ColumnType.Double, as in GetResolvedType, while minutes and hours resolve to
            ' ColumnType.Integer.
            Case IfcSecondInMinute : Return ColumnType.Double
            Case IfcSectionModulusMeasure : Return ColumnType.Double
            Case IfcSectionalAreaIntegralMeasure : Return ColumnType.Double
            Case IfcShearModulusMeasure : Return ColumnType.Double
            Case IfcSolidAngleMeasure : Return ColumnType.Double
            Case IfcSoundPowerMeasure : Return ColumnType.Double
            Case IfcSoundPressureMeasure : Return ColumnType.Double
            Case IfcSpecificHeatCapacityMeasure : Return ColumnType.Double
            Case IfcSpecularExponent : Return ColumnType.Double
            Case IfcSpecularRoughness : Return ColumnType.Double
            Case IfcTemperatureGradientMeasure : Return ColumnType.Double
            Case IfcText : Return ColumnType.String
            Case IfcTextAlignment : Return ColumnType.String
            Case IfcTextDecoration : Return ColumnType.String
            Case IfcTextFontName : Return ColumnType.String
            Case IfcTextTransformation : Return ColumnType.String
            Case IfcThermalAdmittanceMeasure : Return ColumnType.Double
            Case IfcThermalConductivityMeasure : Return ColumnType.Double
            Case IfcThermalExpansionCoefficientMeasure : Return ColumnType.Double
            Case IfcThermalResistanceMeasure : Return ColumnType.Double
            Case IfcThermalTransmittanceMeasure : Return ColumnType.Double
            Case IfcThermodynamicTemperatureMeasure : Return ColumnType.Double
            Case IfcTimeMeasure : Return ColumnType.Double
            ' ColumnType.Integer, matching INTEGER in GetResolvedType.
            Case IfcTimeStamp : Return ColumnType.Integer
            Case IfcTorqueMeasure : Return ColumnType.Double
            Case IfcVaporPermeabilityMeasure : Return ColumnType.Double
            Case IfcVolumeMeasure : Return ColumnType.Double
            Case IfcVolumetricFlowRateMeasure : Return ColumnType.Double
            Case IfcWarpingConstantMeasure : Return ColumnType.Double
            Case IfcWarpingMomentMeasure : Return ColumnType.Double
            ' The last Case. An unmatched name continues to the Return after End Select.
            Case IfcYearNumber : Return ColumnType.Integer
        End Select
        ' Unknown names give ColumnType.Unknown rather than the input, so a caller can tell a
        ' miss from a match without inspecting the string. This holds for any non-Nothing input.
        Return ColumnType.Unknown

    End Function


    ''' <summary>
    ''' Maps a type name to the name used for a single-valued property. Only four names are listed.
    ''' Any other name, including every measure type, is returned upper-cased rather than resolved
    ''' to its base type. For example, "IfcLengthMeasure" gives "IFCLENGTHMEASURE", not "DOUBLE".
    ''' </summary>
    Public Shared Function GetPropertySingleValueResolvedType(item As String) As String

        ' Nothing raises NullReferenceException here as well. Case Else upper-cases the text again,
        ' under the current culture's casing rules.
        Select Case item.ToUpperInvariant
            ' Turns a real-valued name into the text type, so "IfcReal" and "ifcreal" both give
            ' "IFCTEXT". This is the only listed case whose result differs from the upper-cased
            ' input.
            Case IfcReal : Return IfcText
            ' This case and the two below return the same constant the input was matched against.
            ' That is the same string Case Else would produce, so removing any of these three
            ' lines leaves the result unchanged.
            Case IfcInteger : Return IfcInteger
            ' The listed names return fixed constant text, so their result does not depend on the
            ' current culture. Case Else relies on ToUpper, which follows the culture.
            Case IfcBoolean : Return IfcBoolean
            ' A text name that is not listed, such as "IfcIdentifier", is not mapped to IfcLabel.
            ' It reaches Case Else and comes back as "IFCIDENTIFIER".
            Case IfcLabel : Return IfcLabel
            ' Upper-casing here makes the result usable for a direct comparison against the public
            ' constants of this class. For example, "ifcText" comes back as "IFCTEXT", which
            ' equals IfcText.
            Case Else : Return item.ToUpper
        End Select

    End Function
End Class
End Namespace
