#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

#End Region ' Imports

#Region " DefinedTypes class "

Namespace Simplebim.Developer.Core.Libraries.IFC4

''' <summary>
''' Holds the upper-case names of the defined types and maps each one to a ColumnType. The three
''' lookups below are independent Select Case tables, not built from one shared list, so their
''' results can differ for the same name.
''' </summary>
Public Class DefinedTypes

  ''' <summary>
  ''' Values are kept upper case because each lookup compares them with the upper-cased input.
  ''' Values must also stay distinct: Select Case takes the first matching Case, so a repeated value
  ''' would leave its later Case unreachable.
  ''' </summary>
  Public Const IfcStrippedOptional As String = "IFCSTRIPPEDOPTIONAL"
  ''' <summary>
  ''' Every name from here through IfcWarpingMomentMeasure is a Public Const. Its text is therefore
  ''' compiled into any assembly that uses it, and a changed value reaches callers in other
  ''' assemblies only after they are rebuilt. The Select Case blocks below refer to these same
  ''' constants, so they pick up a changed value on their own.
  ''' </summary>
  Public Const IfcAbsorbedDoseMeasure As String = "IFCABSORBEDDOSEMEASURE"
  Public Const IfcAccelerationMeasure As String = "IFCACCELERATIONMEASURE"
  Public Const IfcAmountOfSubstanceMeasure As String = "IFCAMOUNTOFSUBSTANCEMEASURE"
  Public Const IfcAngularVelocityMeasure As String = "IFCANGULARVELOCITYMEASURE"
  ''' <summary>
  ''' IfcArcIndex and IfcLineIndex both resolve to the Integer column type in GetResolvedType and
  ''' GetResolvedDataType. Neither is handled by GetPropertySingleValueResolvedType, which returns
  ''' them upper-cased instead.
  ''' </summary>
  Public Const IfcArcIndex As String = "IFCARCINDEX"
  Public Const IfcAreaDensityMeasure As String = "IFCAREADENSITYMEASURE"
  Public Const IfcAreaMeasure As String = "IFCAREAMEASURE"
  ''' <summary>
  ''' IfcBinary maps to ColumnType.Binary in both full lookups. GetPropertySingleValueResolvedType
  ''' has no Case for it, so "IfcBinary" comes back from that function as "IFCBINARY".
  ''' </summary>
  Public Const IfcBinary As String = "IFCBINARY"
  ''' <summary>
  ''' IfcBoolean resolves to Boolean in all three lookups. IfcStrippedOptional also resolves to
  ''' Boolean, but only in the two full lookups.
  ''' </summary>
  Public Const IfcBoolean As String = "IFCBOOLEAN"
  Public Const IfcBoxAlignment As String = "IFCBOXALIGNMENT"
  Public Const IfcCardinalPointReference As String = "IFCCARDINALPOINTREFERENCE"
  Public Const IfcComplexNumber As String = "IFCCOMPLEXNUMBER"
  ''' <summary>
  ''' IfcCompoundPlaneAngleMeasure resolves to Integer in both full lookups, while
  ''' IfcPlaneAngleMeasure and IfcPositivePlaneAngleMeasure resolve to Double.
  ''' </summary>
  Public Const IfcCompoundPlaneAngleMeasure As String = "IFCCOMPOUNDPLANEANGLEMEASURE"
  Public Const IfcContextDependentMeasure As String = "IFCCONTEXTDEPENDENTMEASURE"
  ''' <summary>
  ''' IfcCountMeasure resolves to Double in both full lookups, whereas IfcDimensionCount and
  ''' IfcIntegerCountRateMeasure resolve to Integer.
  ''' </summary>
  Public Const IfcCountMeasure As String = "IFCCOUNTMEASURE"
  Public Const IfcCurvatureMeasure As String = "IFCCURVATUREMEASURE"
  ''' <summary>
  ''' The calendar names IfcDate, IfcDateTime, IfcDuration and IfcTime resolve to the String column
  ''' type in both full lookups.
  ''' </summary>
  Public Const IfcDate As String = "IFCDATE"
  Public Const IfcDateTime As String = "IFCDATETIME"
  Public Const IfcDayInMonthNumber As String = "IFCDAYINMONTHNUMBER"
  Public Const IfcDayInWeekNumber As String = "IFCDAYINWEEKNUMBER"
  ''' <summary>
  ''' IfcDescriptiveMeasure is one of the eight names GetPropertySingleValueResolvedType handles. It
  ''' is the only constant ending in Measure that resolves to String, and it does so in all three
  ''' lookups.
  ''' </summary>
  Public Const IfcDescriptiveMeasure As String = "IFCDESCRIPTIVEMEASURE"
  Public Const IfcDimensionCount As String = "IFCDIMENSIONCOUNT"
  Public Const IfcDoseEquivalentMeasure As String = "IFCDOSEEQUIVALENTMEASURE"
  Public Const IfcDuration As String = "IFCDURATION"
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
  ''' IfcGloballyUniqueId resolves to String. The lookups classify only the type name, so nothing in
  ''' this class checks the form of an identifier value.
  ''' </summary>
  Public Const IfcGloballyUniqueId As String = "IFCGLOBALLYUNIQUEID"
  Public Const IfcHeatFluxDensityMeasure As String = "IFCHEATFLUXDENSITYMEASURE"
  Public Const IfcHeatingValueMeasure As String = "IFCHEATINGVALUEMEASURE"
  ''' <summary>
  ''' IfcIdentifier, IfcLabel and IfcText resolve to String in all three lookups, so the narrow
  ''' lookup and the full ones agree on them.
  ''' </summary>
  Public Const IfcIdentifier As String = "IFCIDENTIFIER"
  Public Const IfcIlluminanceMeasure As String = "IFCILLUMINANCEMEASURE"
  Public Const IfcInductanceMeasure As String = "IFCINDUCTANCEMEASURE"
  ''' <summary>
  ''' IfcInteger is matched in all three lookups and yields the Integer column type in each.
  ''' IfcPositiveInteger gets the same result, but only from the two full lookups.
  ''' </summary>
  Public Const IfcInteger As String = "IFCINTEGER"
  Public Const IfcIntegerCountRateMeasure As String = "IFCINTEGERCOUNTRATEMEASURE"
  Public Const IfcIonConcentrationMeasure As String = "IFCIONCONCENTRATIONMEASURE"
  Public Const IfcIsothermalMoistureCapacityMeasure As String = "IFCISOTHERMALMOISTURECAPACITYMEASURE"
  Public Const IfcKinematicViscosityMeasure As String = "IFCKINEMATICVISCOSITYMEASURE"
  Public Const IfcLabel As String = "IFCLABEL"
  Public Const IfcLanguageId As String = "IFCLANGUAGEID"
  Public Const IfcLengthMeasure As String = "IFCLENGTHMEASURE"
  Public Const IfcLineIndex As String = "IFCLINEINDEX"
  Public Const IfcLinearForceMeasure As String = "IFCLINEARFORCEMEASURE"
  Public Const IfcLinearMomentMeasure As String = "IFCLINEARMOMENTMEASURE"
  Public Const IfcLinearStiffnessMeasure As String = "IFCLINEARSTIFFNESSMEASURE"
  Public Const IfcLinearVelocityMeasure As String = "IFCLINEARVELOCITYMEASURE"
  ''' <summary>
  ''' IfcLogical is the only name mapped to ColumnType.Logical, and each of the three lookups maps
  ''' it that way.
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
  Public Const IfcModulusOfElasticityMeasure As String = "IFCMODULUSOFELASTICITYMEASURE"
  Public Const IfcModulusOfLinearSubgradeReactionMeasure As String = "IFCMODULUSOFLINEARSUBGRADEREACTIONMEASURE"
  Public Const IfcModulusOfRotationalSubgradeReactionMeasure As String = "IFCMODULUSOFROTATIONALSUBGRADEREACTIONMEASURE"
  Public Const IfcModulusOfSubgradeReactionMeasure As String = "IFCMODULUSOFSUBGRADEREACTIONMEASURE"
  Public Const IfcMoistureDiffusivityMeasure As String = "IFCMOISTUREDIFFUSIVITYMEASURE"
  Public Const IfcMolecularWeightMeasure As String = "IFCMOLECULARWEIGHTMEASURE"
  Public Const IfcMomentOfInertiaMeasure As String = "IFCMOMENTOFINERTIAMEASURE"
  Public Const IfcMonetaryMeasure As String = "IFCMONETARYMEASURE"
  Public Const IfcMonthInYearNumber As String = "IFCMONTHINYEARNUMBER"
  ''' <summary>
  ''' IfcNonNegativeLengthMeasure and IfcPositiveLengthMeasure resolve to Double, like
  ''' IfcLengthMeasure. Nothing in this class enforces the sign limit their names describe.
  ''' </summary>
  Public Const IfcNonNegativeLengthMeasure As String = "IFCNONNEGATIVELENGTHMEASURE"
  Public Const IfcNormalisedRatioMeasure As String = "IFCNORMALISEDRATIOMEASURE"
  Public Const IfcNumericMeasure As String = "IFCNUMERICMEASURE"
  ''' <summary>
  ''' The constant name IfcPHMeasure has two capitals, but its value is "IFCPHMEASURE". An input
  ''' that differs only in case, such as "IfcPhMeasure", therefore still matches after ToUpper.
  ''' </summary>
  Public Const IfcPHMeasure As String = "IFCPHMEASURE"
  Public Const IfcParameterValue As String = "IFCPARAMETERVALUE"
  Public Const IfcPlanarForceMeasure As String = "IFCPLANARFORCEMEASURE"
  Public Const IfcPlaneAngleMeasure As String = "IFCPLANEANGLEMEASURE"
  Public Const IfcPositiveInteger As String = "IFCPOSITIVEINTEGER"
  Public Const IfcPositiveLengthMeasure As String = "IFCPOSITIVELENGTHMEASURE"
  Public Const IfcPositivePlaneAngleMeasure As String = "IFCPOSITIVEPLANEANGLEMEASURE"
  Public Const IfcPositiveRatioMeasure As String = "IFCPOSITIVERATIOMEASURE"
  Public Const IfcPowerMeasure As String = "IFCPOWERMEASURE"
  Public Const IfcPresentableText As String = "IFCPRESENTABLETEXT"
  Public Const IfcPressureMeasure As String = "IFCPRESSUREMEASURE"
  ''' <summary>
  ''' IfcPropertySetDefinitionSet is the only name mapped to ColumnType.Reference. The single-value
  ''' lookup has no Case for it and returns it upper-cased.
  ''' </summary>
  Public Const IfcPropertySetDefinitionSet As String = "IFCPROPERTYSETDEFINITIONSET"
  Public Const IfcRadioActivityMeasure As String = "IFCRADIOACTIVITYMEASURE"
  Public Const IfcRatioMeasure As String = "IFCRATIOMEASURE"
  Public Const IfcReal As String = "IFCREAL"
  Public Const IfcRotationalFrequencyMeasure As String = "IFCROTATIONALFREQUENCYMEASURE"
  Public Const IfcRotationalMassMeasure As String = "IFCROTATIONALMASSMEASURE"
  Public Const IfcRotationalStiffnessMeasure As String = "IFCROTATIONALSTIFFNESSMEASURE"
  Public Const IfcSectionModulusMeasure As String = "IFCSECTIONMODULUSMEASURE"
  Public Const IfcSectionalAreaIntegralMeasure As String = "IFCSECTIONALAREAINTEGRALMEASURE"
  Public Const IfcShearModulusMeasure As String = "IFCSHEARMODULUSMEASURE"
  Public Const IfcSolidAngleMeasure As String = "IFCSOLIDANGLEMEASURE"
  Public Const IfcSoundPowerLevelMeasure As String = "IFCSOUNDPOWERLEVELMEASURE"
  Public Const IfcSoundPowerMeasure As String = "IFCSOUNDPOWERMEASURE"
  Public Const IfcSoundPressureLevelMeasure As String = "IFCSOUNDPRESSURELEVELMEASURE"
  Public Const IfcSoundPressureMeasure As String = "IFCSOUNDPRESSUREMEASURE"
  Public Const IfcSpecificHeatCapacityMeasure As String = "IFCSPECIFICHEATCAPACITYMEASURE"
  Public Const IfcSpecularExponent As String = "IFCSPECULAREXPONENT"
  Public Const IfcSpecularRoughness As String = "IFCSPECULARROUGHNESS"
  Public Const IfcTemperatureGradientMeasure As String = "IFCTEMPERATUREGRADIENTMEASURE"
  Public Const IfcTemperatureRateOfChangeMeasure As String = "IFCTEMPERATURERATEOFCHANGEMEASURE"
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
  ''' <summary>
  ''' IfcTime and IfcTimeMeasure differ by one word but resolve differently: IfcTime gives String
  ''' and IfcTimeMeasure gives Double in both full lookups.
  ''' </summary>
  Public Const IfcTime As String = "IFCTIME"
  Public Const IfcTimeMeasure As String = "IFCTIMEMEASURE"
  Public Const IfcTimeStamp As String = "IFCTIMESTAMP"
  Public Const IfcTorqueMeasure As String = "IFCTORQUEMEASURE"
  ''' <summary>
  ''' IfcURIReference resolves to String in the full lookups even though its name contains
  ''' Reference. Only IfcPropertySetDefinitionSet yields ColumnType.Reference.
  ''' </summary>
  Public Const IfcURIReference As String = "IFCURIREFERENCE"
  Public Const IfcVaporPermeabilityMeasure As String = "IFCVAPORPERMEABILITYMEASURE"
  Public Const IfcVolumeMeasure As String = "IFCVOLUMEMEASURE"
  Public Const IfcVolumetricFlowRateMeasure As String = "IFCVOLUMETRICFLOWRATEMEASURE"
  Public Const IfcWarpingConstantMeasure As String = "IFCWARPINGCONSTANTMEASURE"
  ''' <summary>
  ''' IfcWarpingMomentMeasure is the last constant and also the last Case in both full lookups. The
  ''' Cases in those two functions follow the same order as the constants, so comparing the three
  ''' lists side by side shows a name that lacks a Case.
  ''' </summary>
  Public Const IfcWarpingMomentMeasure As String = "IFCWARPINGMOMENTMEASURE"

  ''' <summary>
  ''' Private constructor: the class holds only constants and Shared functions, so it is not
  ''' instantiated from outside.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Returns the name of the matching ColumnType member as a string, or the input when no Case
  ''' matches. NameOf yields only the last identifier, so "ifcAreaMeasure" gives "Decimal", not
  ''' "ColumnType.Double". NameOf is resolved at compile time, so renaming a ColumnType member
  ''' silently changes the string returned here as well.
  ''' </summary>
  Public Shared Function GetResolvedType(item As String) As String
    ' item must not be Nothing: calling ToUpper on Nothing throws NullReferenceException before
    ' any Case is tried. Upper-casing first lets "IfcLabel", "IFCLABEL" and "ifclabel" all reach
    ' the same Case.
    Select Case item.ToUpper
      ' Every constant value differs from every other, so an upper-cased input can match at most
      ' one Case, and moving Cases around does not change any result. IfcStrippedOptional is
      ' tested first and yields "Boolean".
      Case IfcStrippedOptional
        Return NameOf(ColumnType.Boolean)
      ' Worked example: GetResolvedType("IfcAbsorbedDoseMeasure") upper-cases the input to
      ' "IFCABSORBEDDOSEMEASURE", matches this Case and returns NameOf(ColumnType.Double), which
      ' is the plain string "Double".
      Case IfcAbsorbedDoseMeasure
        Return NameOf(ColumnType.Double)
      Case IfcAccelerationMeasure
        Return NameOf(ColumnType.Double)
      Case IfcAmountOfSubstanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcAngularVelocityMeasure
        Return NameOf(ColumnType.Double)
      ' Index-like names such as IfcArcIndex, and IfcCardinalPointReference below, return
      ' "Integer".
      Case IfcArcIndex
        Return NameOf(ColumnType.Integer)
      Case IfcAreaDensityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcAreaMeasure
        Return NameOf(ColumnType.Double)
      ' The only defined type that resolves to a Binary column.
      Case IfcBinary
        Return NameOf(ColumnType.Binary)
      ' "IfcBoolean" returns "Boolean", the same string GetPropertySingleValueResolvedType returns
      ' for it.
      Case IfcBoolean
        Return NameOf(ColumnType.Boolean)
      Case IfcBoxAlignment
        Return NameOf(ColumnType.String)
      Case IfcCardinalPointReference
        Return NameOf(ColumnType.Integer)
      Case IfcComplexNumber
        Return NameOf(ColumnType.Double)
      ' The compound plane angle resolves to Integer, while IfcPlaneAngleMeasure and
      ' IfcPositivePlaneAngleMeasure resolve to Decimal.
      Case IfcCompoundPlaneAngleMeasure
        Return NameOf(ColumnType.Integer)
      Case IfcContextDependentMeasure
        Return NameOf(ColumnType.Double)
      ' IfcCountMeasure resolves to Decimal, while IfcIntegerCountRateMeasure resolves to Integer.
      Case IfcCountMeasure
        Return NameOf(ColumnType.Double)
      Case IfcCurvatureMeasure
        Return NameOf(ColumnType.Double)
      ' "ifcdate" in any casing returns "String". The result names the column type, not the
      ' defined type, so the caller gets "String" and not "Date".
      Case IfcDate
        Return NameOf(ColumnType.String)
      Case IfcDateTime
        Return NameOf(ColumnType.String)
      Case IfcDayInMonthNumber
        Return NameOf(ColumnType.Integer)
      Case IfcDayInWeekNumber
        Return NameOf(ColumnType.Integer)
      Case IfcDescriptiveMeasure
        Return NameOf(ColumnType.String)
      Case IfcDimensionCount
        Return NameOf(ColumnType.Integer)
      Case IfcDoseEquivalentMeasure
        Return NameOf(ColumnType.Double)
      Case IfcDuration
        Return NameOf(ColumnType.String)
      Case IfcDynamicViscosityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcElectricCapacitanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcElectricChargeMeasure
        Return NameOf(ColumnType.Double)
      Case IfcElectricConductanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcElectricCurrentMeasure
        Return NameOf(ColumnType.Double)
      Case IfcElectricResistanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcElectricVoltageMeasure
        Return NameOf(ColumnType.Double)
      Case IfcEnergyMeasure
        Return NameOf(ColumnType.Double)
      ' The three font names return "String", as IfcTextFontName does further down.
      Case IfcFontStyle
        Return NameOf(ColumnType.String)
      Case IfcFontVariant
        Return NameOf(ColumnType.String)
      Case IfcFontWeight
        Return NameOf(ColumnType.String)
      Case IfcForceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcFrequencyMeasure
        Return NameOf(ColumnType.Double)
      Case IfcGloballyUniqueId
        Return NameOf(ColumnType.String)
      Case IfcHeatFluxDensityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcHeatingValueMeasure
        Return NameOf(ColumnType.Double)
      Case IfcIdentifier
        Return NameOf(ColumnType.String)
      Case IfcIlluminanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcInductanceMeasure
        Return NameOf(ColumnType.Double)
      ' IfcInteger and IfcIntegerCountRateMeasure are separate Cases. Select Case compares whole
      ' strings, so the shorter name never matches the longer one as a prefix, and both return
      ' "Integer".
      Case IfcInteger
        Return NameOf(ColumnType.Integer)
      Case IfcIntegerCountRateMeasure
        Return NameOf(ColumnType.Integer)
      Case IfcIonConcentrationMeasure
        Return NameOf(ColumnType.Double)
      Case IfcIsothermalMoistureCapacityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcKinematicViscosityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLabel
        Return NameOf(ColumnType.String)
      Case IfcLanguageId
        Return NameOf(ColumnType.String)
      ' Example: "IfcLengthMeasure" returns "Double" here, while
      ' GetPropertySingleValueResolvedType returns "IFCLENGTHMEASURE" for the same input.
      Case IfcLengthMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLineIndex
        Return NameOf(ColumnType.Integer)
      Case IfcLinearForceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLinearMomentMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLinearStiffnessMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLinearVelocityMeasure
        Return NameOf(ColumnType.Double)
      ' Logical stays a column type of its own, separate from Boolean, in all three lookups.
      Case IfcLogical
        Return NameOf(ColumnType.Logical)
      Case IfcLuminousFluxMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLuminousIntensityDistributionMeasure
        Return NameOf(ColumnType.Double)
      Case IfcLuminousIntensityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMagneticFluxDensityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMagneticFluxMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMassDensityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMassFlowRateMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMassMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMassPerLengthMeasure
        Return NameOf(ColumnType.Double)
      Case IfcModulusOfElasticityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcModulusOfLinearSubgradeReactionMeasure
        Return NameOf(ColumnType.Double)
      Case IfcModulusOfRotationalSubgradeReactionMeasure
        Return NameOf(ColumnType.Double)
      Case IfcModulusOfSubgradeReactionMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMoistureDiffusivityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMolecularWeightMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMomentOfInertiaMeasure
        Return NameOf(ColumnType.Double)
      ' IfcMonetaryMeasure returns "Double", like the physical measures; none of the lookups has a
      ' separate currency column type.
      Case IfcMonetaryMeasure
        Return NameOf(ColumnType.Double)
      Case IfcMonthInYearNumber
        Return NameOf(ColumnType.Integer)
      Case IfcNonNegativeLengthMeasure
        Return NameOf(ColumnType.Double)
      Case IfcNormalisedRatioMeasure
        Return NameOf(ColumnType.Double)
      Case IfcNumericMeasure
        Return NameOf(ColumnType.Double)
      Case IfcPHMeasure
        Return NameOf(ColumnType.Double)
      Case IfcParameterValue
        Return NameOf(ColumnType.Double)
      Case IfcPlanarForceMeasure
        Return NameOf(ColumnType.Double)
      ' IfcPlaneAngleMeasure returns "Double", as IfcPositivePlaneAngleMeasure does below.
      ' IfcCompoundPlaneAngleMeasure above returns "Integer".
      Case IfcPlaneAngleMeasure
        Return NameOf(ColumnType.Double)
      ' IfcPositiveInteger returns "Integer". Only the name is classified here; the sign of any
      ' value is not checked.
      Case IfcPositiveInteger
        Return NameOf(ColumnType.Integer)
      Case IfcPositiveLengthMeasure
        Return NameOf(ColumnType.Double)
      Case IfcPositivePlaneAngleMeasure
        Return NameOf(ColumnType.Double)
      Case IfcPositiveRatioMeasure
        Return NameOf(ColumnType.Double)
      Case IfcPowerMeasure
        Return NameOf(ColumnType.Double)
      Case IfcPresentableText
        Return NameOf(ColumnType.String)
      Case IfcPressureMeasure
        Return NameOf(ColumnType.Double)
      ' The only defined type that resolves to a Reference column; every other name resolves to a
      ' value or text column.
      Case IfcPropertySetDefinitionSet
        Return NameOf(ColumnType.Reference)
      Case IfcRadioActivityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcRatioMeasure
        Return NameOf(ColumnType.Double)
      ' IfcReal returns "Double". IfcReal and IfcInteger are the only numeric names that
      ' GetPropertySingleValueResolvedType also handles, and it returns the same strings for them.
      Case IfcReal
        Return NameOf(ColumnType.Double)
      Case IfcRotationalFrequencyMeasure
        Return NameOf(ColumnType.Double)
      Case IfcRotationalMassMeasure
        Return NameOf(ColumnType.Double)
      Case IfcRotationalStiffnessMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSectionModulusMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSectionalAreaIntegralMeasure
        Return NameOf(ColumnType.Double)
      Case IfcShearModulusMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSolidAngleMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSoundPowerLevelMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSoundPowerMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSoundPressureLevelMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSoundPressureMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSpecificHeatCapacityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcSpecularExponent
        Return NameOf(ColumnType.Double)
      Case IfcSpecularRoughness
        Return NameOf(ColumnType.Double)
      Case IfcTemperatureGradientMeasure
        Return NameOf(ColumnType.Double)
      Case IfcTemperatureRateOfChangeMeasure
        Return NameOf(ColumnType.Double)
      ' The five names beginning with IfcText all return "String". IfcText itself is also one of
      ' the eight names in GetPropertySingleValueResolvedType.
      Case IfcText
        Return NameOf(ColumnType.String)
      Case IfcTextAlignment
        Return NameOf(ColumnType.String)
      Case IfcTextDecoration
        Return NameOf(ColumnType.String)
      Case IfcTextFontName
        Return NameOf(ColumnType.String)
      Case IfcTextTransformation
        Return NameOf(ColumnType.String)
      Case IfcThermalAdmittanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcThermalConductivityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcThermalExpansionCoefficientMeasure
        Return NameOf(ColumnType.Double)
      Case IfcThermalResistanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcThermalTransmittanceMeasure
        Return NameOf(ColumnType.Double)
      Case IfcThermodynamicTemperatureMeasure
        Return NameOf(ColumnType.Double)
      ' IfcTime returns "String" while IfcTimeMeasure in the next Case returns "Double". Both are
      ' exact-match Cases, so neither name can fall into the other.
      Case IfcTime
        Return NameOf(ColumnType.String)
      Case IfcTimeMeasure
        Return NameOf(ColumnType.Double)
      ' IfcTimeStamp resolves to Integer, whereas IfcDate, IfcDateTime, IfcTime and IfcDuration
      ' all resolve to Text.
      Case IfcTimeStamp
        ' GetResolvedType("IfcTimeStamp") therefore returns the string "Integer", and
        ' GetResolvedDataType returns ColumnType.Integer for the same input.
        Return NameOf(ColumnType.Integer)
      Case IfcTorqueMeasure
        Return NameOf(ColumnType.Double)
      Case IfcURIReference
        Return NameOf(ColumnType.String)
      Case IfcVaporPermeabilityMeasure
        Return NameOf(ColumnType.Double)
      Case IfcVolumeMeasure
        Return NameOf(ColumnType.Double)
      Case IfcVolumetricFlowRateMeasure
        Return NameOf(ColumnType.Double)
      Case IfcWarpingConstantMeasure
        Return NameOf(ColumnType.Double)
      Case IfcWarpingMomentMeasure
        Return NameOf(ColumnType.Double)
      ' No Trim is applied before matching, so " IfcLabel" with a leading space falls through and
      ' comes back unchanged, and an empty string comes back empty. ToUpper uses the current
      ' culture; where that culture upper-cases "i" differently, an input such as "IfcInteger" may
      ' not equal "IFCINTEGER" and lands here. Because the input is echoed,
      ' GetResolvedType("Double") returns "Double", the same string a resolved measure name gives.
      Case Else
        ' Unmatched names come back exactly as passed, with their casing intact: "MyType" gives
        ' "MyType". Passing a column type name such as "Text" also lands here, since no constant
        ' equals "TEXT", and returns "Text" unchanged.
        Return item
    End Select
  End Function

  ''' <summary>
  ''' Same lookup as GetResolvedType, but it returns the ColumnType value itself instead of its
  ''' name. Its Case list repeats GetResolvedType name for name. A new constant needs a Case in each
  ''' function where it should resolve; otherwise it falls through to Case Else.
  ''' </summary>
  Public Shared Function GetResolvedDataType(item As String) As ColumnType
    ' Same precondition as GetResolvedType: item must not be Nothing, or ToUpper throws.
    Select Case item.ToUpper
      ' Each Case here returns the same ColumnType member whose name GetResolvedType returns for
      ' that input. For example, "IfcAreaMeasure" gives ColumnType.Double here and "Double" there.
      ' An edit to one table has to be repeated in the other to keep them in step.
      Case IfcStrippedOptional
        Return ColumnType.Boolean
      Case IfcAbsorbedDoseMeasure
        Return ColumnType.Double
      Case IfcAccelerationMeasure
        Return ColumnType.Double
      Case IfcAmountOfSubstanceMeasure
        Return ColumnType.Double
      Case IfcAngularVelocityMeasure
        Return ColumnType.Double
      Case IfcArcIndex
        Return ColumnType.Integer
      Case IfcAreaDensityMeasure
        Return ColumnType.Double
      Case IfcAreaMeasure
        Return ColumnType.Double
      ' IfcBinary is the only name here that returns ColumnType.Binary.
      Case IfcBinary
        Return ColumnType.Binary
      Case IfcBoolean
        Return ColumnType.Boolean
      Case IfcBoxAlignment
        Return ColumnType.String
      Case IfcCardinalPointReference
        Return ColumnType.Integer
      ' ComplexNumber, NormalisedRatioMeasure, NumericMeasure, ParameterValue,
      ' PositiveRatioMeasure, RatioMeasure, Real, SpecularExponent and SpecularRoughness resolve
      ' to Real here. GetResolvedType returns "Decimal" for every one of these nine names. The two
      ' tables are written out separately, so changing one does not change the other.
      Case IfcComplexNumber
        ' IfcComplexNumber returns ColumnType.Double, the member whose name GetResolvedType
        ' returns for it.
        Return ColumnType.Double
      Case IfcCompoundPlaneAngleMeasure
        Return ColumnType.Integer
      Case IfcContextDependentMeasure
        Return ColumnType.Double
      Case IfcCountMeasure
        Return ColumnType.Double
      Case IfcCurvatureMeasure
        Return ColumnType.Double
      ' IfcDate and IfcDateTime return ColumnType.String, and so do IfcDuration and IfcTime
      ' further down.
      Case IfcDate
        Return ColumnType.String
      Case IfcDateTime
        Return ColumnType.String
      Case IfcDayInMonthNumber
        Return ColumnType.Integer
      Case IfcDayInWeekNumber
        Return ColumnType.Integer
      Case IfcDescriptiveMeasure
        Return ColumnType.String
      Case IfcDimensionCount
        Return ColumnType.Integer
      Case IfcDoseEquivalentMeasure
        Return ColumnType.Double
      Case IfcDuration
        Return ColumnType.String
      Case IfcDynamicViscosityMeasure
        Return ColumnType.Double
      Case IfcElectricCapacitanceMeasure
        Return ColumnType.Double
      Case IfcElectricChargeMeasure
        Return ColumnType.Double
      Case IfcElectricConductanceMeasure
        Return ColumnType.Double
      Case IfcElectricCurrentMeasure
        Return ColumnType.Double
      Case IfcElectricResistanceMeasure
        Return ColumnType.Double
      Case IfcElectricVoltageMeasure
        Return ColumnType.Double
      Case IfcEnergyMeasure
        Return ColumnType.Double
      Case IfcFontStyle
        Return ColumnType.String
      Case IfcFontVariant
        Return ColumnType.String
      Case IfcFontWeight
        Return ColumnType.String
      Case IfcForceMeasure
        Return ColumnType.Double
      Case IfcFrequencyMeasure
        Return ColumnType.Double
      Case IfcGloballyUniqueId
        Return ColumnType.String
      Case IfcHeatFluxDensityMeasure
        Return ColumnType.Double
      Case IfcHeatingValueMeasure
        Return ColumnType.Double
      Case IfcIdentifier
        Return ColumnType.String
      Case IfcIlluminanceMeasure
        Return ColumnType.Double
      Case IfcInductanceMeasure
        Return ColumnType.Double
      ' IfcInteger returns ColumnType.Integer. GetPropertySingleValueResolvedType returns
      ' "Integer" for the same name.
      Case IfcInteger
        Return ColumnType.Integer
      Case IfcIntegerCountRateMeasure
        Return ColumnType.Integer
      Case IfcIonConcentrationMeasure
        Return ColumnType.Double
      Case IfcIsothermalMoistureCapacityMeasure
        Return ColumnType.Double
      Case IfcKinematicViscosityMeasure
        Return ColumnType.Double
      Case IfcLabel
        Return ColumnType.String
      Case IfcLanguageId
        Return ColumnType.String
      ' Example: GetResolvedDataType("ifclengthmeasure") upper-cases the input, matches this Case
      ' and returns ColumnType.Double.
      Case IfcLengthMeasure
        Return ColumnType.Double
      Case IfcLineIndex
        Return ColumnType.Integer
      Case IfcLinearForceMeasure
        Return ColumnType.Double
      Case IfcLinearMomentMeasure
        Return ColumnType.Double
      Case IfcLinearStiffnessMeasure
        Return ColumnType.Double
      Case IfcLinearVelocityMeasure
        Return ColumnType.Double
      Case IfcLogical
        Return ColumnType.Logical
      Case IfcLuminousFluxMeasure
        Return ColumnType.Double
      Case IfcLuminousIntensityDistributionMeasure
        Return ColumnType.Double
      Case IfcLuminousIntensityMeasure
        Return ColumnType.Double
      Case IfcMagneticFluxDensityMeasure
        Return ColumnType.Double
      Case IfcMagneticFluxMeasure
        Return ColumnType.Double
      Case IfcMassDensityMeasure
        Return ColumnType.Double
      Case IfcMassFlowRateMeasure
        Return ColumnType.Double
      Case IfcMassMeasure
        Return ColumnType.Double
      Case IfcMassPerLengthMeasure
        Return ColumnType.Double
      Case IfcModulusOfElasticityMeasure
        Return ColumnType.Double
      Case IfcModulusOfLinearSubgradeReactionMeasure
        Return ColumnType.Double
      Case IfcModulusOfRotationalSubgradeReactionMeasure
        Return ColumnType.Double
      Case IfcModulusOfSubgradeReactionMeasure
        Return ColumnType.Double
      Case IfcMoistureDiffusivityMeasure
        Return ColumnType.Double
      Case IfcMolecularWeightMeasure
        Return ColumnType.Double
      Case IfcMomentOfInertiaMeasure
        Return ColumnType.Double
      Case IfcMonetaryMeasure
        Return ColumnType.Double
      Case IfcMonthInYearNumber
        Return ColumnType.Integer
      Case IfcNonNegativeLengthMeasure
        Return ColumnType.Double
      Case IfcNormalisedRatioMeasure
        Return ColumnType.Double
      Case IfcNumericMeasure
        Return ColumnType.Double
      Case IfcPHMeasure
        Return ColumnType.Double
      Case IfcParameterValue
        Return ColumnType.Double
      Case IfcPlanarForceMeasure
        Return ColumnType.Double
      Case IfcPlaneAngleMeasure
        Return ColumnType.Double
      Case IfcPositiveInteger
        Return ColumnType.Integer
      Case IfcPositiveLengthMeasure
        Return ColumnType.Double
      Case IfcPositivePlaneAngleMeasure
        Return ColumnType.Double
      Case IfcPositiveRatioMeasure
        Return ColumnType.Double
      Case IfcPowerMeasure
        Return ColumnType.Double
      Case IfcPresentableText
        Return ColumnType.String
      Case IfcPressureMeasure
        Return ColumnType.Double
      ' IfcPropertySetDefinitionSet returns ColumnType.Reference, the only Reference mapping in
      ' this table, as in GetResolvedType.
      Case IfcPropertySetDefinitionSet
        Return ColumnType.Reference
      Case IfcRadioActivityMeasure
        Return ColumnType.Double
      Case IfcRatioMeasure
        Return ColumnType.Double
      ' IfcReal returns ColumnType.Double here.
      Case IfcReal
        Return ColumnType.Double
      Case IfcRotationalFrequencyMeasure
        Return ColumnType.Double
      Case IfcRotationalMassMeasure
        Return ColumnType.Double
      Case IfcRotationalStiffnessMeasure
        Return ColumnType.Double
      Case IfcSectionModulusMeasure
        Return ColumnType.Double
      Case IfcSectionalAreaIntegralMeasure
        Return ColumnType.Double
      Case IfcShearModulusMeasure
        Return ColumnType.Double
      Case IfcSolidAngleMeasure
        Return ColumnType.Double
      Case IfcSoundPowerLevelMeasure
        Return ColumnType.Double
      Case IfcSoundPowerMeasure
        Return ColumnType.Double
      Case IfcSoundPressureLevelMeasure
        Return ColumnType.Double
      Case IfcSoundPressureMeasure
        Return ColumnType.Double
      Case IfcSpecificHeatCapacityMeasure
        Return ColumnType.Double
      Case IfcSpecularExponent
        Return ColumnType.Double
      Case IfcSpecularRoughness
        Return ColumnType.Double
      Case IfcTemperatureGradientMeasure
        Return ColumnType.Double
      Case IfcTemperatureRateOfChangeMeasure
        Return ColumnType.Double
      Case IfcText
        Return ColumnType.String
      Case IfcTextAlignment
        Return ColumnType.String
      Case IfcTextDecoration
        Return ColumnType.String
      Case IfcTextFontName
        Return ColumnType.String
      Case IfcTextTransformation
        Return ColumnType.String
      Case IfcThermalAdmittanceMeasure
        Return ColumnType.Double
      Case IfcThermalConductivityMeasure
        Return ColumnType.Double
      Case IfcThermalExpansionCoefficientMeasure
        Return ColumnType.Double
      Case IfcThermalResistanceMeasure
        Return ColumnType.Double
      Case IfcThermalTransmittanceMeasure
        Return ColumnType.Double
      Case IfcThermodynamicTemperatureMeasure
        Return ColumnType.Double
      Case IfcTime
        Return ColumnType.String
      Case IfcTimeMeasure
        Return ColumnType.Double
      ' As in GetResolvedType, IfcTimeStamp is the only date or time name that resolves to
      ' Integer; the others resolve to Text.
      Case IfcTimeStamp
        Return ColumnType.Integer
      Case IfcTorqueMeasure
        Return ColumnType.Double
      Case IfcURIReference
        Return ColumnType.String
      Case IfcVaporPermeabilityMeasure
        Return ColumnType.Double
      Case IfcVolumeMeasure
        Return ColumnType.Double
      Case IfcVolumetricFlowRateMeasure
        Return ColumnType.Double
      Case IfcWarpingConstantMeasure
        Return ColumnType.Double
      Case IfcWarpingMomentMeasure
        Return ColumnType.Double
      ' An empty string, a name with surrounding spaces and every unlisted name all reach this
      ' branch. They all receive the same default ColumnType value, whichever member, if any, that
      ' value corresponds to.
      Case Else
        ' For an unmatched name this returns Nothing converted to ColumnType rather than echoing
        ' the input, as GetResolvedType does. A caller therefore gets no string back to fall back
        ' on.
        Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Narrower lookup covering only eight basic names. Every other defined type, including every
  ''' measure, reaches Case Else.
  ''' </summary>
  Public Shared Function GetPropertySingleValueResolvedType(item As String) As String
    ' Same precondition as the other lookups: ToUpper on Nothing throws NullReferenceException.
    Select Case item.ToUpper
      ' For each of the eight names handled here, the string returned equals what GetResolvedType
      ' returns for the same name. The two functions differ only for names missing from this list
      ' and in their Case Else results.
      Case IfcInteger
        Return NameOf(ColumnType.Integer)
      Case IfcReal
        ' IfcReal gives "Decimal" here, which agrees with GetResolvedType but not with
        ' GetResolvedDataType, where it resolves to Real.
        Return NameOf(ColumnType.Double)
      ' IfcBoolean returns "Boolean". IfcStrippedOptional, which resolves to "Boolean" in
      ' GetResolvedType, has no Case here and is returned as "IFCSTRIPPEDOPTIONAL".
      Case IfcBoolean
        Return NameOf(ColumnType.Boolean)
      ' IfcIdentifier, IfcText, IfcLabel and IfcDescriptiveMeasure all return "String", so the
      ' return value does not show which of the four was passed.
      Case IfcIdentifier
        Return NameOf(ColumnType.String)
      Case IfcText
        Return NameOf(ColumnType.String)
      Case IfcLabel
        Return NameOf(ColumnType.String)
      Case IfcDescriptiveMeasure
        Return NameOf(ColumnType.String)
      ' IfcLogical returns "Logical", kept apart from "Boolean" here as in the full lookups.
      Case IfcLogical
        Return NameOf(ColumnType.Logical)
      ' Each result of this function is one of the five strings "Integer", "Double", "Boolean",
      ' "String" and "Logical", or an upper-cased input. An unrecognized mixed-case name never
      ' comes back unchanged, as it does from GetResolvedType. The input is upper-cased twice, for
      ' the Select Case and again here, and both calls use the current culture.
      Case Else
        ' Unlike GetResolvedType, the fallback returns the upper-cased input. For example,
        ' "IfcLengthMeasure" gives "IFCLENGTHMEASURE", because that measure is not among the eight
        ' names handled here.
        Return item.ToUpper
    End Select
  End Function

End Class

End Namespace

#End Region ' DefinedTypes class
