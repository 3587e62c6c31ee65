Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
''' <summary>
''' Holds the names of the IFC 2x3 defined value types and three shared lookups over them. Each
''' lookup matches names without regard to case.
''' </summary>
Public Class DefinedTypes


    ''' <summary>
    ''' Every value is the type name in upper case, because all three lookups upper-case their input
    ''' before matching. A value with any lower-case letter would never match. As a result,
    ''' "IfcAreaMeasure", "ifcareameasure" and "IFCAREAMEASURE" all select the same case.
    ''' </summary>
    Public Const IfcAbsorbedDoseMeasure = "IFCABSORBEDDOSEMEASURE"
    ''' <summary>
    ''' Each constant serves as a Case label in all three lookups, so a name added here resolves
    ''' nowhere until it also gets a Case in GetResolvedType and in GetResolvedDataType. Being a
    ''' Public Const, its value is compiled into any code that references it. A changed value
    ''' therefore reaches other assemblies only after they are rebuilt.
    ''' </summary>
    Public Const IfcAccelerationMeasure = "IFCACCELERATIONMEASURE"
    Public Const IfcAmountOfSubstanceMeasure = "IFCAMOUNTOFSUBSTANCEMEASURE"
    Public Const IfcAngularVelocityMeasure = "IFCANGULARVELOCITYMEASURE"
    Public Const IfcAreaMeasure = "IFCAREAMEASURE"
    ''' <summary>
    ''' BoxAlignment comes before Boolean here. The order of the constants has no effect on
    ''' matching. Select Case takes the first Case whose value equals the upper-cased input, so the
    ''' order of the Case clauses could matter only if two constants held the same text.
    ''' </summary>
    Public Const IfcBoxAlignment = "IFCBOXALIGNMENT"
    Public Const IfcBoolean = "IFCBOOLEAN"
    ''' <summary>
    ''' ComplexNumber resolves to real in GetResolvedType and gets ColumnType.Double in
    ''' GetResolvedDataType, so it is stored as one plain number with no unit.
    ''' </summary>
    Public Const IfcComplexNumber = "IFCCOMPLEXNUMBER"
    ''' <summary>
    ''' CompoundPlaneAngleMeasure resolves to integer and gets ColumnType.Double. PlaneAngleMeasure
    ''' and PositivePlaneAngleMeasure resolve to real and get ColumnType.MeasureValue, so the three
    ''' angle types do not share a column type.
    ''' </summary>
    Public Const IfcCompoundPlaneAngleMeasure = "IFCCOMPOUNDPLANEANGLEMEASURE"
    Public Const IfcContextDependentMeasure = "IFCCONTEXTDEPENDENTMEASURE"
    Public Const IfcCountMeasure = "IFCCOUNTMEASURE"
    Public Const IfcCurvatureMeasure = "IFCCURVATUREMEASURE"
    ''' <summary>
    ''' DayInMonthNumber and DaylightSavingHour both resolve to integer. Like every name that
    ''' resolves to integer, they get ColumnType.Double in GetResolvedDataType.
    ''' </summary>
    Public Const IfcDayInMonthNumber = "IFCDAYINMONTHNUMBER"
    Public Const IfcDaylightSavingHour = "IFCDAYLIGHTSAVINGHOUR"
    ''' <summary>
    ''' DescriptiveMeasure is the name with a Measure suffix that resolves to text and gets a String
    ''' column.
    ''' </summary>
    Public Const IfcDescriptiveMeasure = "IFCDESCRIPTIVEMEASURE"
    Public Const IfcDimensionCount = "IFCDIMENSIONCOUNT"
    Public Const IfcDoseEquivalentMeasure = "IFCDOSEEQUIVALENTMEASURE"
    Public Const IfcDynamicViscosityMeasure = "IFCDYNAMICVISCOSITYMEASURE"
    Public Const IfcElectricCapacitanceMeasure = "IFCELECTRICCAPACITANCEMEASURE"
    Public Const IfcElectricChargeMeasure = "IFCELECTRICCHARGEMEASURE"
    Public Const IfcElectricConductanceMeasure = "IFCELECTRICCONDUCTANCEMEASURE"
    Public Const IfcElectricCurrentMeasure = "IFCELECTRICCURRENTMEASURE"
    Public Const IfcElectricResistanceMeasure = "IFCELECTRICRESISTANCEMEASURE"
    Public Const IfcElectricVoltageMeasure = "IFCELECTRICVOLTAGEMEASURE"
    Public Const IfcEnergyMeasure = "IFCENERGYMEASURE"
    Public Const IfcFontStyle = "IFCFONTSTYLE"
    Public Const IfcFontVariant = "IFCFONTVARIANT"
    Public Const IfcFontWeight = "IFCFONTWEIGHT"
    Public Const IfcForceMeasure = "IFCFORCEMEASURE"
    Public Const IfcFrequencyMeasure = "IFCFREQUENCYMEASURE"
    ''' <summary>
    ''' GloballyUniqueId resolves to text and gets a String column, so its value is never treated as
    ''' a number.
    ''' </summary>
    Public Const IfcGloballyUniqueId = "IFCGLOBALLYUNIQUEID"
    Public Const IfcHeatFluxDensityMeasure = "IFCHEATFLUXDENSITYMEASURE"
    Public Const IfcHeatingValueMeasure = "IFCHEATINGVALUEMEASURE"
    Public Const IfcHourInDay = "IFCHOURINDAY"
    ''' <summary>
    ''' Identifier is one of the three names, with Text and Label, that
    ''' GetPropertySingleValueResolvedType folds into DataResolvedTypes.IfcText.
    ''' </summary>
    Public Const IfcIdentifier = "IFCIDENTIFIER"
    Public Const IfcIlluminanceMeasure = "IFCILLUMINANCEMEASURE"
    Public Const IfcInductanceMeasure = "IFCINDUCTANCEMEASURE"
    ''' <summary>
    ''' IfcInteger is matched by all three lookups. It resolves to DataResolvedTypes.IfcInteger in
    ''' both resolving methods and gets ColumnType.Double as its column.
    ''' </summary>
    Public Const IfcInteger = "IFCINTEGER"
    Public Const IfcIntegerCountRateMeasure = "IFCINTEGERCOUNTRATEMEASURE"
    Public Const IfcIonConcentrationMeasure = "IFCIONCONCENTRATIONMEASURE"
    Public Const IfcIsothermalMoistureCapacityMeasure = "IFCISOTHERMALMOISTURECAPACITYMEASURE"
    Public Const IfcKinematicViscosityMeasure = "IFCKINEMATICVISCOSITYMEASURE"
    ''' <summary>
    ''' Label resolves to DataResolvedTypes.IfcText in both resolving methods, so the two agree on
    ''' this name.
    ''' </summary>
    Public Const IfcLabel = "IFCLABEL"
    Public Const IfcLengthMeasure = "IFCLENGTHMEASURE"
    Public Const IfcLinearForceMeasure = "IFCLINEARFORCEMEASURE"
    Public Const IfcLinearMomentMeasure = "IFCLINEARMOMENTMEASURE"
    Public Const IfcLinearStiffnessMeasure = "IFCLINEARSTIFFNESSMEASURE"
    Public Const IfcLinearVelocityMeasure = "IFCLINEARVELOCITYMEASURE"
    ''' <summary>
    ''' Logical has its own resolved type in both resolving methods and its own ColumnType.Logical,
    ''' so it never folds into Boolean.
    ''' </summary>
    Public Const IfcLogical = "IFCLOGICAL"
    Public Const IfcLuminousFluxMeasure = "IFCLUMINOUSFLUXMEASURE"
    Public Const IfcLuminousIntensityDistributionMeasure = "IFCLUMINOUSINTENSITYDISTRIBUTIONMEASURE"
    Public Const IfcLuminousIntensityMeasure = "IFCLUMINOUSINTENSITYMEASURE"
    Public Const IfcMagneticFluxDensityMeasure = "IFCMAGNETICFLUXDENSITYMEASURE"
    Public Const IfcMagneticFluxMeasure = "IFCMAGNETICFLUXMEASURE"
    Public Const IfcMassDensityMeasure = "IFCMASSDENSITYMEASURE"
    Public Const IfcMassFlowRateMeasure = "IFCMASSFLOWRATEMEASURE"
    Public Const IfcMassMeasure = "IFCMASSMEASURE"
    Public Const IfcMassPerLengthMeasure = "IFCMASSPERLENGTHMEASURE"
    ''' <summary>
    ''' MinuteInHour resolves to integer with a Double column, while SecondInMinute resolves to real
    ''' with a Double column.
    ''' </summary>
    Public Const IfcMinuteInHour = "IFCMINUTEINHOUR"
    Public Const IfcModulusOfElasticityMeasure = "IFCMODULUSOFELASTICITYMEASURE"
    Public Const IfcModulusOfLinearSubgradeReactionMeasure = "IFCMODULUSOFLINEARSUBGRADEREACTIONMEASURE"
    Public Const IfcModulusOfRotationalSubgradeReactionMeasure = "IFCMODULUSOFROTATIONALSUBGRADEREACTIONMEASURE"
    Public Const IfcModulusOfSubgradeReactionMeasure = "IFCMODULUSOFSUBGRADEREACTIONMEASURE"
    Public Const IfcMoistureDiffusivityMeasure = "IFCMOISTUREDIFFUSIVITYMEASURE"
    Public Const IfcMolecularWeightMeasure = "IFCMOLECULARWEIGHTMEASURE"
    Public Const IfcMomentOfInertiaMeasure = "IFCMOMENTOFINERTIAMEASURE"
    Public Const IfcMonetaryMeasure = "IFCMONETARYMEASURE"
    Public Const IfcMonthInYearNumber = "IFCMONTHINYEARNUMBER"
    ''' <summary>
    ''' NormalisedRatioMeasure gets ColumnType.MeasureValue, unlike RatioMeasure and
    ''' PositiveRatioMeasure, which get ColumnType.Double.
    ''' </summary>
    Public Const IfcNormalisedRatioMeasure = "IFCNORMALISEDRATIOMEASURE"
    Public Const IfcNumericMeasure = "IFCNUMERICMEASURE"
    ''' <summary>
    ''' PHMeasure comes before ParameterValue here. Matching depends only on the text of each value,
    ''' not on where it sits.
    ''' </summary>
    Public Const IfcPHMeasure = "IFCPHMEASURE"
    Public Const IfcParameterValue = "IFCPARAMETERVALUE"
    Public Const IfcPlanarForceMeasure = "IFCPLANARFORCEMEASURE"
    Public Const IfcPlaneAngleMeasure = "IFCPLANEANGLEMEASURE"
    Public Const IfcPositiveLengthMeasure = "IFCPOSITIVELENGTHMEASURE"
    Public Const IfcPositivePlaneAngleMeasure = "IFCPOSITIVEPLANEANGLEMEASURE"
    Public Const IfcPositiveRatioMeasure = "IFCPOSITIVERATIOMEASURE"
    Public Const IfcPowerMeasure = "IFCPOWERMEASURE"
    Public Const IfcPresentableText = "IFCPRESENTABLETEXT"
    Public Const IfcPressureMeasure = "IFCPRESSUREMEASURE"
    Public Const IfcRadioActivityMeasure = "IFCRADIOACTIVITYMEASURE"
    Public Const IfcRatioMeasure = "IFCRATIOMEASURE"
    ''' <summary>
    ''' IfcReal resolves to DataResolvedTypes.IfcReal in both resolving methods, and its column type
    ''' is Double rather than MeasureValue.
    ''' </summary>
    Public Const IfcReal = "IFCREAL"
    Public Const IfcRotationalFrequencyMeasure = "IFCROTATIONALFREQUENCYMEASURE"
    Public Const IfcRotationalMassMeasure = "IFCROTATIONALMASSMEASURE"
    Public Const IfcRotationalStiffnessMeasure = "IFCROTATIONALSTIFFNESSMEASURE"
    ''' <summary>
    ''' SecondInMinute is the time part that resolves to real. Hour, minute, day, month and year
    ''' resolve to integer.
    ''' </summary>
    Public Const IfcSecondInMinute = "IFCSECONDINMINUTE"
    Public Const IfcSectionModulusMeasure = "IFCSECTIONMODULUSMEASURE"
    Public Const IfcSectionalAreaIntegralMeasure = "IFCSECTIONALAREAINTEGRALMEASURE"
    Public Const IfcShearModulusMeasure = "IFCSHEARMODULUSMEASURE"
    Public Const IfcSolidAngleMeasure = "IFCSOLIDANGLEMEASURE"
    Public Const IfcSoundPowerMeasure = "IFCSOUNDPOWERMEASURE"
    Public Const IfcSoundPressureMeasure = "IFCSOUNDPRESSUREMEASURE"
    Public Const IfcSpecificHeatCapacityMeasure = "IFCSPECIFICHEATCAPACITYMEASURE"
    ''' <summary>
    ''' SpecularExponent and SpecularRoughness resolve to real with Double columns, unlike most
    ''' other real types, which get MeasureValue.
    ''' </summary>
    Public Const IfcSpecularExponent = "IFCSPECULAREXPONENT"
    Public Const IfcSpecularRoughness = "IFCSPECULARROUGHNESS"
    Public Const IfcTemperatureGradientMeasure = "IFCTEMPERATUREGRADIENTMEASURE"
    ''' <summary>
    ''' IfcText is the target that Label and Identifier share in GetPropertySingleValueResolvedType.
    ''' </summary>
    Public Const IfcText = "IFCTEXT"
    Public Const IfcTextAlignment = "IFCTEXTALIGNMENT"
    Public Const IfcTextDecoration = "IFCTEXTDECORATION"
    Public Const IfcTextFontName = "IFCTEXTFONTNAME"
    Public Const IfcTextTransformation = "IFCTEXTTRANSFORMATION"
    Public Const IfcThermalAdmittanceMeasure = "IFCTHERMALADMITTANCEMEASURE"
    Public Const IfcThermalConductivityMeasure = "IFCTHERMALCONDUCTIVITYMEASURE"
    Public Const IfcThermalExpansionCoefficientMeasure = "IFCTHERMALEXPANSIONCOEFFICIENTMEASURE"
    Public Const IfcThermalResistanceMeasure = "IFCTHERMALRESISTANCEMEASURE"
    Public Const IfcThermalTransmittanceMeasure = "IFCTHERMALTRANSMITTANCEMEASURE"
    Public Const IfcThermodynamicTemperatureMeasure = "IFCTHERMODYNAMICTEMPERATUREMEASURE"
    Public Const IfcTimeMeasure = "IFCTIMEMEASURE"
    ''' <summary>
    ''' TimeStamp resolves to integer and gets a Double column, while TimeMeasure resolves to real
    ''' and gets MeasureValue.
    ''' </summary>
    Public Const IfcTimeStamp = "IFCTIMESTAMP"
    Public Const IfcTorqueMeasure = "IFCTORQUEMEASURE"
    Public Const IfcVaporPermeabilityMeasure = "IFCVAPORPERMEABILITYMEASURE"
    Public Const IfcVolumeMeasure = "IFCVOLUMEMEASURE"
    Public Const IfcVolumetricFlowRateMeasure = "IFCVOLUMETRICFLOWRATEMEASURE"
    Public Const IfcWarpingConstantMeasure = "IFCWARPINGCONSTANTMEASURE"
    Public Const IfcWarpingMomentMeasure = "IFCWARPINGMOMENTMEASURE"
    ''' <summary>
    ''' YearNumber is the last constant. Like the other date parts, it resolves to integer and gets
    ''' a Double column.
    ''' </summary>
    Public Const IfcYearNumber = "IFCYEARNUMBER"

    ''' <summary>
    ''' Private so the class cannot be instantiated. It is used only through its shared constants
    ''' and functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Resolves only the seven base value types. Every other name, measure types included, comes
    ''' back upper-cased rather than resolved. For example, "IfcLengthMeasure" yields
    ''' "IFCLENGTHMEASURE" here but DataResolvedTypes.IfcReal from GetResolvedType. Passing Nothing
    ''' throws on ToUpper, and an empty string comes back empty.
    ''' </summary>
    Public Shared Function GetPropertySingleValueResolvedType(ByVal item As String) As String
        ' Upper-casing makes the match ignore the case of the input.
        Select Case item.ToUpperInvariant()
            ' Seven names are recognised, and anything else drops to Case Else. Example:
            ' "ifcBoolean" is upper-cased to "IFCBOOLEAN", which equals IfcBoolean, so the result
            ' is DataResolvedTypes.IfcBoolean. The input Nothing never gets this far, because
            ' ToUpperInvariant throws on it first.
            Case IfcBoolean
                Return DataResolvedTypes.IfcBoolean
            ' An integer value resolves to DataResolvedTypes.IfcInteger, the same result
            ' GetResolvedType gives for this name.
            Case IfcInteger
                Return DataResolvedTypes.IfcInteger
            ' Only the bare real name reaches this case. A measure such as "IfcLengthMeasure"
            ' matches nothing here and comes back as the upper-cased name, although
            ' GetResolvedType would give it DataResolvedTypes.IfcReal.
            Case IfcReal
                Return DataResolvedTypes.IfcReal
            ' Text is the first of the three names that resolve to DataResolvedTypes.IfcText.
            Case IfcText
                Return DataResolvedTypes.IfcText
            ' GetResolvedType also maps Label to text, so both resolving methods give the same
            ' result for this name.
            Case IfcLabel
                ' Label resolves to the same text type as IfcText, so the result cannot tell the
                ' two apart.
                Return DataResolvedTypes.IfcText
            Case IfcIdentifier
                ' Identifier also collapses to the plain text type.
                Return DataResolvedTypes.IfcText
            Case IfcLogical
                ' Logical keeps its own resolved type rather than folding into boolean.
                Return DataResolvedTypes.IfcLogical
            ' The match upper-cases with the invariant culture, but this fallback uses ToUpper,
            ' which follows the current culture. Under a culture with its own casing rules, the
            ' returned text can differ from the invariant form used in matching. Example:
            ' "IfcFooBar" comes back as "IFCFOOBAR" under the invariant rules.
            Case Else
                ' The fallback is the upper-cased name, so an unknown name comes back in the same
                ' form as the constants above. The caller's original spelling is not kept.
                Return item.ToUpper()
        End Select
    End Function

    ''' <summary>
    ''' Maps each constant of this class to one of five resolved types: real, integer, text, boolean
    ''' or logical. Every case here must stay in step with GetResolvedDataType: real goes with a
    ''' Measure or Double column, integer with Number, text with Text, boolean with Boolean and
    ''' logical with Logical. A name added to the constants but missed in either method resolves
    ''' differently in each. Passing Nothing throws on the ToUpper call.
    ''' </summary>
    Public Shared Function GetResolvedType(ByVal item As String) As String
        ' Same case-insensitive match as above.
        Select Case item.ToUpperInvariant()
            ' Each Case returns one of five DataResolvedTypes values. Example:
            ' "ifcabsorbeddosemeasure" is upper-cased to "IFCABSORBEDDOSEMEASURE", which matches
            ' this first case and returns DataResolvedTypes.IfcReal. The Case clauses follow the
            ' order of the constants, which keeps a gap easy to spot against GetResolvedDataType.
            Case IfcAbsorbedDoseMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcAccelerationMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcAmountOfSubstanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcAngularVelocityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcAreaMeasure
                Return DataResolvedTypes.IfcReal
            ' BoxAlignment also gets a String column in GetResolvedDataType, so its resolved type
            ' and its column agree.
            Case IfcBoxAlignment
                ' BoxAlignment and the font and text presentation types further down resolve to
                ' text.
                Return DataResolvedTypes.IfcText
            ' Boolean resolves to the same value here as in GetPropertySingleValueResolvedType.
            Case IfcBoolean
                Return DataResolvedTypes.IfcBoolean
            Case IfcComplexNumber
                ' A complex number resolves to a single real.
                Return DataResolvedTypes.IfcReal
            Case IfcCompoundPlaneAngleMeasure
                ' This angle type resolves to integer, unlike every other angle measure, which
                ' resolves to real.
                Return DataResolvedTypes.IfcInteger
            ' ContextDependentMeasure resolves to real, but its column is Double rather than
            ' MeasureValue.
            Case IfcContextDependentMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcCountMeasure
                ' CountMeasure resolves to real, while IntegerCountRateMeasure resolves to
                ' integer.
                Return DataResolvedTypes.IfcReal
            Case IfcCurvatureMeasure
                Return DataResolvedTypes.IfcReal
            ' Day, hour, minute, month and year numbers resolve to integer. GetResolvedDataType
            ' gives each of them ColumnType.Double, so a caller that needs to tell integers from
            ' reals must use this method, not the column type.
            Case IfcDayInMonthNumber
                Return DataResolvedTypes.IfcInteger
            Case IfcDaylightSavingHour
                Return DataResolvedTypes.IfcInteger
            Case IfcDescriptiveMeasure
                ' DescriptiveMeasure resolves to text despite the Measure suffix in its name.
                Return DataResolvedTypes.IfcText
            ' DimensionCount resolves to integer, unlike CountMeasure, which resolves to real.
            Case IfcDimensionCount
                Return DataResolvedTypes.IfcInteger
            Case IfcDoseEquivalentMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcDynamicViscosityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcElectricCapacitanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcElectricChargeMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcElectricConductanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcElectricCurrentMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcElectricResistanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcElectricVoltageMeasure
                Return DataResolvedTypes.IfcReal
            ' Energy is one of the many physical measures that resolve to real and get
            ' ColumnType.MeasureValue as their column.
            Case IfcEnergyMeasure
                Return DataResolvedTypes.IfcReal
            ' The three font types resolve to text here and get String columns in
            ' GetResolvedDataType.
            Case IfcFontStyle
                Return DataResolvedTypes.IfcText
            Case IfcFontVariant
                Return DataResolvedTypes.IfcText
            Case IfcFontWeight
                Return DataResolvedTypes.IfcText
            Case IfcForceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcFrequencyMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcGloballyUniqueId
                ' A globally unique id is resolved as text.
                Return DataResolvedTypes.IfcText
            Case IfcHeatFluxDensityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcHeatingValueMeasure
                Return DataResolvedTypes.IfcReal
            ' HourInDay resolves to integer. DaylightSavingHour resolves the same way.
            Case IfcHourInDay
                Return DataResolvedTypes.IfcInteger
            ' Identifier resolves to text here too, matching GetPropertySingleValueResolvedType.
            Case IfcIdentifier
                Return DataResolvedTypes.IfcText
            Case IfcIlluminanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcInductanceMeasure
                Return DataResolvedTypes.IfcReal
            ' The integer base type maps to itself, in line with the first resolving method.
            Case IfcInteger
                Return DataResolvedTypes.IfcInteger
            Case IfcIntegerCountRateMeasure
                ' This count rate resolves to integer.
                Return DataResolvedTypes.IfcInteger
            Case IfcIonConcentrationMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcIsothermalMoistureCapacityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcKinematicViscosityMeasure
                Return DataResolvedTypes.IfcReal
            ' Label resolves to text, the same as in the first resolving method.
            Case IfcLabel
                Return DataResolvedTypes.IfcText
            ' Worked trace: "IfcLengthMeasure" is upper-cased to "IFCLENGTHMEASURE" and returns
            ' DataResolvedTypes.IfcReal here. GetResolvedDataType then gives it
            ' ColumnType.MeasureValue.
            Case IfcLengthMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLinearForceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLinearMomentMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLinearStiffnessMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLinearVelocityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLogical
                ' Logical stays separate from boolean here too, matching
                ' GetPropertySingleValueResolvedType.
                Return DataResolvedTypes.IfcLogical
            Case IfcLuminousFluxMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLuminousIntensityDistributionMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcLuminousIntensityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMagneticFluxDensityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMagneticFluxMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMassDensityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMassFlowRateMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMassMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMassPerLengthMeasure
                Return DataResolvedTypes.IfcReal
            ' MinuteInHour resolves to integer, unlike SecondInMinute further down.
            Case IfcMinuteInHour
                Return DataResolvedTypes.IfcInteger
            Case IfcModulusOfElasticityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcModulusOfLinearSubgradeReactionMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcModulusOfRotationalSubgradeReactionMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcModulusOfSubgradeReactionMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMoistureDiffusivityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMolecularWeightMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMomentOfInertiaMeasure
                Return DataResolvedTypes.IfcReal
            ' MonetaryMeasure resolves to real like the physical measures, and its column is
            ' MeasureValue.
            Case IfcMonetaryMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcMonthInYearNumber
                Return DataResolvedTypes.IfcInteger
            ' NormalisedRatioMeasure resolves to real, as do RatioMeasure and
            ' PositiveRatioMeasure. Only their column types differ.
            Case IfcNormalisedRatioMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcNumericMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcPHMeasure
                Return DataResolvedTypes.IfcReal
            ' ParameterValue resolves to real, and GetResolvedDataType gives it a Double column.
            Case IfcParameterValue
                Return DataResolvedTypes.IfcReal
            Case IfcPlanarForceMeasure
                Return DataResolvedTypes.IfcReal
            ' PlaneAngleMeasure resolves to real, while CompoundPlaneAngleMeasure above resolves
            ' to integer.
            Case IfcPlaneAngleMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcPositiveLengthMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcPositivePlaneAngleMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcPositiveRatioMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcPowerMeasure
                Return DataResolvedTypes.IfcReal
            ' PresentableText resolves to text with a String column, like the other text
            ' presentation types.
            Case IfcPresentableText
                Return DataResolvedTypes.IfcText
            Case IfcPressureMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcRadioActivityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcRatioMeasure
                Return DataResolvedTypes.IfcReal
            ' The bare real base type resolves to itself, the same as in the first resolving
            ' method.
            Case IfcReal
                Return DataResolvedTypes.IfcReal
            Case IfcRotationalFrequencyMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcRotationalMassMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcRotationalStiffnessMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcSecondInMinute
                ' Seconds resolve to real, while hour, minute, day, month and year resolve to
                ' integer. This keeps fractional seconds.
                Return DataResolvedTypes.IfcReal
            Case IfcSectionModulusMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcSectionalAreaIntegralMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcShearModulusMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcSolidAngleMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcSoundPowerMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcSoundPressureMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcSpecificHeatCapacityMeasure
                Return DataResolvedTypes.IfcReal
            ' SpecularExponent and SpecularRoughness resolve to real here, but both get Double
            ' rather than MeasureValue as their column.
            Case IfcSpecularExponent
                Return DataResolvedTypes.IfcReal
            Case IfcSpecularRoughness
                Return DataResolvedTypes.IfcReal
            Case IfcTemperatureGradientMeasure
                Return DataResolvedTypes.IfcReal
            ' Text resolves to itself, as in the first resolving method.
            Case IfcText
                Return DataResolvedTypes.IfcText
            Case IfcTextAlignment
                Return DataResolvedTypes.IfcText
            Case IfcTextDecoration
                Return DataResolvedTypes.IfcText
            Case IfcTextFontName
                Return DataResolvedTypes.IfcText
            Case IfcTextTransformation
                Return DataResolvedTypes.IfcText
            Case IfcThermalAdmittanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcThermalConductivityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcThermalExpansionCoefficientMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcThermalResistanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcThermalTransmittanceMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcThermodynamicTemperatureMeasure
                Return DataResolvedTypes.IfcReal
            ' TimeMeasure resolves to real and gets MeasureValue, while TimeStamp just below
            ' resolves to integer.
            Case IfcTimeMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcTimeStamp
                ' A time stamp resolves to integer, not text.
                Return DataResolvedTypes.IfcInteger
            Case IfcTorqueMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcVaporPermeabilityMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcVolumeMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcVolumetricFlowRateMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcWarpingConstantMeasure
                Return DataResolvedTypes.IfcReal
            Case IfcWarpingMomentMeasure
                Return DataResolvedTypes.IfcReal
            ' YearNumber resolves to integer and is the last recognised name before the fallback.
            Case IfcYearNumber
                Return DataResolvedTypes.IfcInteger
            ' The input Nothing never gets here, because ToUpperInvariant on it throws before any
            ' Case is tested.
            Case Else
                ' An unknown name is returned exactly as passed, in its original case, so
                ' "IfcFooBar" stays "IfcFooBar". GetPropertySingleValueResolvedType would return
                ' "IFCFOOBAR" for the same input, so the two methods disagree on unknown names.
                Return item
        End Select
    End Function


    ''' <summary>
    ''' Gives the column type for a value type. Measure is the column for a real that carries a
    ''' unit, and Double is the column for a plain real. Moving a type between these two changes
    ''' whether its column has a unit. Double is used only for ComplexNumber,
    ''' ContextDependentMeasure, CountMeasure, ParameterValue, PositiveRatioMeasure, RatioMeasure,
    ''' Real, SecondInMinute, SpecularExponent and SpecularRoughness. Passing Nothing throws on
    ''' ToUpper.
    ''' </summary>
    Public Shared Function GetResolvedDataType(ByVal item As String) As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType
        ' Same case-insensitive match as above.
        Select Case item.ToUpperInvariant()
            ' Each Case returns one member of ColumnType. Example: "IFCABSORBEDDOSEMEASURE"
            ' matches here and gets MeasureValue, which agrees with the real type that
            ' GetResolvedType gives it. Names that resolve to real are split between MeasureValue
            ' and Double, so the resolved type alone does not decide the column.
            Case IfcAbsorbedDoseMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcAccelerationMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcAmountOfSubstanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcAngularVelocityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcAreaMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' BoxAlignment gets a String column, in step with its text resolved type.
            Case IfcBoxAlignment
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            ' Boolean gets ColumnType.Boolean, kept apart from Logical below.
            Case IfcBoolean
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Boolean
            Case IfcComplexNumber
                ' A complex number gets one Double column.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            ' The column type here is ColumnType.Double, the one every integer-resolving name
            ' receives. PlaneAngleMeasure and PositivePlaneAngleMeasure get MeasureValue instead.
            Case IfcCompoundPlaneAngleMeasure
                ' Number column, matching the integer resolved type above, while PlaneAngleMeasure
                ' and PositivePlaneAngleMeasure get Measure.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcContextDependentMeasure
                ' A context dependent measure resolves to real but gets Double, so no unit is
                ' attached.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcCountMeasure
                ' CountMeasure gets a plain Double column, with no unit.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcCurvatureMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' DayInMonthNumber gets Double, like each of the integer date and time parts.
            Case IfcDayInMonthNumber
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcDaylightSavingHour
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcDescriptiveMeasure
                ' Text column, in step with the text resolved type above.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            ' DimensionCount gets a Double column, matching its integer resolved type under the
            ' rule that integer names map to Double.
            Case IfcDimensionCount
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcDoseEquivalentMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcDynamicViscosityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcElectricCapacitanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcElectricChargeMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcElectricConductanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcElectricCurrentMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcElectricResistanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcElectricVoltageMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' Energy gets MeasureValue, like the other physical measures that resolve to real.
            Case IfcEnergyMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcFontStyle
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcFontVariant
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcFontWeight
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcForceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcFrequencyMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcGloballyUniqueId
                ' Text column, in step with the text resolved type of the globally unique id.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcHeatFluxDensityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcHeatingValueMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' HourInDay gets a Double column.
            Case IfcHourInDay
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcIdentifier
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcIlluminanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcInductanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' IfcInteger gets the same ColumnType.Double as IfcReal. A column built from this
            ' result cannot show whether its values are integers, so that distinction lives only
            ' in GetResolvedType.
            Case IfcInteger
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcIntegerCountRateMeasure
                ' Number column, in step with the integer resolved type of
                ' IntegerCountRateMeasure.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcIonConcentrationMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcIsothermalMoistureCapacityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcKinematicViscosityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' Label gets a String column, like Text and Identifier.
            Case IfcLabel
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            ' LengthMeasure gets MeasureValue, which completes the trace started in
            ' GetResolvedType: a real with a unit-bearing column.
            Case IfcLengthMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLinearForceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLinearMomentMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLinearStiffnessMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLinearVelocityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLogical
                ' Logical has its own column type, separate from Boolean.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Logical
            Case IfcLuminousFluxMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLuminousIntensityDistributionMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcLuminousIntensityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMagneticFluxDensityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMagneticFluxMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMassDensityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMassFlowRateMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMassMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMassPerLengthMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' MinuteInHour gets Double, as do the other integer date and time parts.
            Case IfcMinuteInHour
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcModulusOfElasticityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcModulusOfLinearSubgradeReactionMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcModulusOfRotationalSubgradeReactionMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcModulusOfSubgradeReactionMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMoistureDiffusivityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMolecularWeightMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcMomentOfInertiaMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' MonetaryMeasure gets MeasureValue, not Double.
            Case IfcMonetaryMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' MonthInYearNumber gets a Double column.
            Case IfcMonthInYearNumber
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcNormalisedRatioMeasure
                ' Of the three ratio types, only this one gets a Measure column. RatioMeasure and
                ' PositiveRatioMeasure get Double.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcNumericMeasure
                ' NumericMeasure gets a Measure column, while IfcReal at the same resolved type
                ' gets Double.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcPHMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcParameterValue
                ' A parameter value is stored as a plain real.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcPlanarForceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' PlaneAngleMeasure gets MeasureValue, while CompoundPlaneAngleMeasure above gets
            ' Double.
            Case IfcPlaneAngleMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcPositiveLengthMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcPositivePlaneAngleMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' PositiveRatioMeasure gets Double, the same as RatioMeasure, while
            ' NormalisedRatioMeasure gets MeasureValue.
            Case IfcPositiveRatioMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcPowerMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' PresentableText gets a String column.
            Case IfcPresentableText
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcPressureMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcRadioActivityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcRatioMeasure
                ' Ratio values are stored as plain reals without a unit.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcReal
                ' IfcReal itself gets Double, so a bare real carries no unit column.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcRotationalFrequencyMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcRotationalMassMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcRotationalStiffnessMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSecondInMinute
                ' Matches the real resolved type above: seconds get a Double column, not Number
                ' like the other time parts.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcSectionModulusMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSectionalAreaIntegralMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcShearModulusMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSolidAngleMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSoundPowerMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSoundPressureMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSpecificHeatCapacityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcSpecularExponent
                ' SpecularExponent and SpecularRoughness resolve to real but get Double, not
                ' Measure.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            ' SpecularRoughness gets Double, the same as SpecularExponent.
            Case IfcSpecularRoughness
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcTemperatureGradientMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' Text gets ColumnType.String. Every name that resolves to text in GetResolvedType
            ' gets String here.
            Case IfcText
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcTextAlignment
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcTextDecoration
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcTextFontName
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcTextTransformation
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String
            Case IfcThermalAdmittanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcThermalConductivityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcThermalExpansionCoefficientMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcThermalResistanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcThermalTransmittanceMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcThermodynamicTemperatureMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' TimeMeasure gets MeasureValue, while TimeStamp below gets Double.
            Case IfcTimeMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcTimeStamp
                ' Kept as Number to agree with the integer resolved type of IfcTimeStamp.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            Case IfcTorqueMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcVaporPermeabilityMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcVolumeMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcVolumetricFlowRateMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcWarpingConstantMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            Case IfcWarpingMomentMeasure
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.MeasureValue
            ' YearNumber gets Double, like the other integer date parts.
            Case IfcYearNumber
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Double
            ' The fallback is ColumnType.Unknown, not an exception. A Nothing argument still
            ' throws earlier, at ToUpperInvariant.
            Case Else
                ' Unknown names, including an empty string, get None rather than an exception.
                ' None is the only sign here that the name was not recognised.
                Return Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Unknown
        End Select
    End Function

End Class
End Namespace
