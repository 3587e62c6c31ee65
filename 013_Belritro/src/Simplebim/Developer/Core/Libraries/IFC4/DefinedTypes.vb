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
  Public Const IfcAbsorbedDoseMeasure As String = "IFCABSORBEDDOSEMEASURE"
  Public Const IfcAccelerationMeasure As String = "IFCACCELERATIONMEASURE"
  Public Const IfcAmountOfSubstanceMeasure As String = "IFCAMOUNTOFSUBSTANCEMEASURE"
  Public Const IfcAngularVelocityMeasure As String = "IFCANGULARVELOCITYMEASURE"
  Public Const IfcArcIndex As String = "IFCARCINDEX"
  Public Const IfcAreaDensityMeasure As String = "IFCAREADENSITYMEASURE"
  Public Const IfcAreaMeasure As String = "IFCAREAMEASURE"
  Public Const IfcBinary As String = "IFCBINARY"
  Public Const IfcBoolean As String = "IFCBOOLEAN"
  Public Const IfcBoxAlignment As String = "IFCBOXALIGNMENT"
  Public Const IfcCardinalPointReference As String = "IFCCARDINALPOINTREFERENCE"
  Public Const IfcComplexNumber As String = "IFCCOMPLEXNUMBER"
  Public Const IfcCompoundPlaneAngleMeasure As String = "IFCCOMPOUNDPLANEANGLEMEASURE"
  Public Const IfcContextDependentMeasure As String = "IFCCONTEXTDEPENDENTMEASURE"
  Public Const IfcCountMeasure As String = "IFCCOUNTMEASURE"
  Public Const IfcCurvatureMeasure As String = "IFCCURVATUREMEASURE"
  Public Const IfcDate As String = "IFCDATE"
  Public Const IfcDateTime As String = "IFCDATETIME"
  Public Const IfcDayInMonthNumber As String = "IFCDAYINMONTHNUMBER"
  Public Const IfcDayInWeekNumber As String = "IFCDAYINWEEKNUMBER"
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
  Public Const IfcGloballyUniqueId As String = "IFCGLOBALLYUNIQUEID"
  Public Const IfcHeatFluxDensityMeasure As String = "IFCHEATFLUXDENSITYMEASURE"
  Public Const IfcHeatingValueMeasure As String = "IFCHEATINGVALUEMEASURE"
  Public Const IfcIdentifier As String = "IFCIDENTIFIER"
  Public Const IfcIlluminanceMeasure As String = "IFCILLUMINANCEMEASURE"
  Public Const IfcInductanceMeasure As String = "IFCINDUCTANCEMEASURE"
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
  Public Const IfcNonNegativeLengthMeasure As String = "IFCNONNEGATIVELENGTHMEASURE"
  Public Const IfcNormalisedRatioMeasure As String = "IFCNORMALISEDRATIOMEASURE"
  Public Const IfcNumericMeasure As String = "IFCNUMERICMEASURE"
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
  Public Const IfcTime As String = "IFCTIME"
  Public Const IfcTimeMeasure As String = "IFCTIMEMEASURE"
  Public Const IfcTimeStamp As String = "IFCTIMESTAMP"
  Public Const IfcTorqueMeasure As String = "IFCTORQUEMEASURE"
  Public Const IfcURIReference As String = "IFCURIREFERENCE"
  Public Const IfcVaporPermeabilityMeasure As String = "IFCVAPORPERMEABILITYMEASURE"
  Public Const IfcVolumeMeasure As String = "IFCVOLUMEMEASURE"
  Public Const IfcVolumetricFlowRateMeasure As String = "IFCVOLUMETRICFLOWRATEMEASURE"
  Public Const IfcWarpingConstantMeasure As String = "IFCWARPINGCONSTANTMEASURE"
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
  ''' "ColumnType.Decimal". NameOf is resolved at compile time, so renaming a ColumnType member
  ''' silently changes the string returned here as well.
  ''' </summary>
  Public Shared Function GetResolvedType(item As String) As String
    ' item must not be Nothing: calling ToUpper on Nothing throws NullReferenceException before
    ' any Case is tried. Upper-casing first lets "IfcLabel", "IFCLABEL" and "ifclabel" all reach
    ' the same Case.
    Select Case item.ToUpper
      Case IfcStrippedOptional
        Return NameOf(ColumnType.Boolean)
      Case IfcAbsorbedDoseMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcAccelerationMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcAmountOfSubstanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcAngularVelocityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcArcIndex
        Return NameOf(ColumnType.Integer)
      Case IfcAreaDensityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcAreaMeasure
        Return NameOf(ColumnType.Decimal)
      ' The only defined type that resolves to a Binary column.
      Case IfcBinary
        Return NameOf(ColumnType.Binary)
      Case IfcBoolean
        Return NameOf(ColumnType.Boolean)
      Case IfcBoxAlignment
        Return NameOf(ColumnType.Text)
      Case IfcCardinalPointReference
        Return NameOf(ColumnType.Integer)
      Case IfcComplexNumber
        Return NameOf(ColumnType.Decimal)
      ' The compound plane angle resolves to Integer, while IfcPlaneAngleMeasure and
      ' IfcPositivePlaneAngleMeasure resolve to Decimal.
      Case IfcCompoundPlaneAngleMeasure
        Return NameOf(ColumnType.Integer)
      Case IfcContextDependentMeasure
        Return NameOf(ColumnType.Decimal)
      ' IfcCountMeasure resolves to Decimal, while IfcIntegerCountRateMeasure resolves to Integer.
      Case IfcCountMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcCurvatureMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcDate
        Return NameOf(ColumnType.Text)
      Case IfcDateTime
        Return NameOf(ColumnType.Text)
      Case IfcDayInMonthNumber
        Return NameOf(ColumnType.Integer)
      Case IfcDayInWeekNumber
        Return NameOf(ColumnType.Integer)
      Case IfcDescriptiveMeasure
        Return NameOf(ColumnType.Text)
      Case IfcDimensionCount
        Return NameOf(ColumnType.Integer)
      Case IfcDoseEquivalentMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcDuration
        Return NameOf(ColumnType.Text)
      Case IfcDynamicViscosityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcElectricCapacitanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcElectricChargeMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcElectricConductanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcElectricCurrentMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcElectricResistanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcElectricVoltageMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcEnergyMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcFontStyle
        Return NameOf(ColumnType.Text)
      Case IfcFontVariant
        Return NameOf(ColumnType.Text)
      Case IfcFontWeight
        Return NameOf(ColumnType.Text)
      Case IfcForceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcFrequencyMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcGloballyUniqueId
        Return NameOf(ColumnType.Text)
      Case IfcHeatFluxDensityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcHeatingValueMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcIdentifier
        Return NameOf(ColumnType.Text)
      Case IfcIlluminanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcInductanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcInteger
        Return NameOf(ColumnType.Integer)
      Case IfcIntegerCountRateMeasure
        Return NameOf(ColumnType.Integer)
      Case IfcIonConcentrationMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcIsothermalMoistureCapacityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcKinematicViscosityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLabel
        Return NameOf(ColumnType.Text)
      Case IfcLanguageId
        Return NameOf(ColumnType.Text)
      Case IfcLengthMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLineIndex
        Return NameOf(ColumnType.Integer)
      Case IfcLinearForceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLinearMomentMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLinearStiffnessMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLinearVelocityMeasure
        Return NameOf(ColumnType.Decimal)
      ' Logical stays a column type of its own, separate from Boolean, in all three lookups.
      Case IfcLogical
        Return NameOf(ColumnType.Logical)
      Case IfcLuminousFluxMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLuminousIntensityDistributionMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcLuminousIntensityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMagneticFluxDensityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMagneticFluxMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMassDensityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMassFlowRateMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMassMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMassPerLengthMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcModulusOfElasticityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcModulusOfLinearSubgradeReactionMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcModulusOfRotationalSubgradeReactionMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcModulusOfSubgradeReactionMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMoistureDiffusivityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMolecularWeightMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMomentOfInertiaMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMonetaryMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcMonthInYearNumber
        Return NameOf(ColumnType.Integer)
      Case IfcNonNegativeLengthMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcNormalisedRatioMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcNumericMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPHMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcParameterValue
        Return NameOf(ColumnType.Decimal)
      Case IfcPlanarForceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPlaneAngleMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPositiveInteger
        Return NameOf(ColumnType.Integer)
      Case IfcPositiveLengthMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPositivePlaneAngleMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPositiveRatioMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPowerMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcPresentableText
        Return NameOf(ColumnType.Text)
      Case IfcPressureMeasure
        Return NameOf(ColumnType.Decimal)
      ' The only defined type that resolves to a Reference column; every other name resolves to a
      ' value or text column.
      Case IfcPropertySetDefinitionSet
        Return NameOf(ColumnType.Reference)
      Case IfcRadioActivityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcRatioMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcReal
        Return NameOf(ColumnType.Decimal)
      Case IfcRotationalFrequencyMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcRotationalMassMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcRotationalStiffnessMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSectionModulusMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSectionalAreaIntegralMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcShearModulusMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSolidAngleMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSoundPowerLevelMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSoundPowerMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSoundPressureLevelMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSoundPressureMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSpecificHeatCapacityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcSpecularExponent
        Return NameOf(ColumnType.Decimal)
      Case IfcSpecularRoughness
        Return NameOf(ColumnType.Decimal)
      Case IfcTemperatureGradientMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcTemperatureRateOfChangeMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcText
        Return NameOf(ColumnType.Text)
      Case IfcTextAlignment
        Return NameOf(ColumnType.Text)
      Case IfcTextDecoration
        Return NameOf(ColumnType.Text)
      Case IfcTextFontName
        Return NameOf(ColumnType.Text)
      Case IfcTextTransformation
        Return NameOf(ColumnType.Text)
      Case IfcThermalAdmittanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcThermalConductivityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcThermalExpansionCoefficientMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcThermalResistanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcThermalTransmittanceMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcThermodynamicTemperatureMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcTime
        Return NameOf(ColumnType.Text)
      Case IfcTimeMeasure
        Return NameOf(ColumnType.Decimal)
      ' IfcTimeStamp resolves to Integer, whereas IfcDate, IfcDateTime, IfcTime and IfcDuration
      ' all resolve to Text.
      Case IfcTimeStamp
        Return NameOf(ColumnType.Integer)
      Case IfcTorqueMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcURIReference
        Return NameOf(ColumnType.Text)
      Case IfcVaporPermeabilityMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcVolumeMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcVolumetricFlowRateMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcWarpingConstantMeasure
        Return NameOf(ColumnType.Decimal)
      Case IfcWarpingMomentMeasure
        Return NameOf(ColumnType.Decimal)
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
      Case IfcStrippedOptional
        Return ColumnType.Boolean
      Case IfcAbsorbedDoseMeasure
        Return ColumnType.Decimal
      Case IfcAccelerationMeasure
        Return ColumnType.Decimal
      Case IfcAmountOfSubstanceMeasure
        Return ColumnType.Decimal
      Case IfcAngularVelocityMeasure
        Return ColumnType.Decimal
      Case IfcArcIndex
        Return ColumnType.Integer
      Case IfcAreaDensityMeasure
        Return ColumnType.Decimal
      Case IfcAreaMeasure
        Return ColumnType.Decimal
      Case IfcBinary
        Return ColumnType.Binary
      Case IfcBoolean
        Return ColumnType.Boolean
      Case IfcBoxAlignment
        Return ColumnType.Text
      Case IfcCardinalPointReference
        Return ColumnType.Integer
      ' ComplexNumber, NormalisedRatioMeasure, NumericMeasure, ParameterValue,
      ' PositiveRatioMeasure, RatioMeasure, Real, SpecularExponent and SpecularRoughness resolve
      ' to Real here. GetResolvedType returns "Decimal" for every one of these nine names. The two
      ' tables are written out separately, so changing one does not change the other.
      Case IfcComplexNumber
        Return ColumnType.Real
      Case IfcCompoundPlaneAngleMeasure
        Return ColumnType.Integer
      Case IfcContextDependentMeasure
        Return ColumnType.Decimal
      Case IfcCountMeasure
        Return ColumnType.Decimal
      Case IfcCurvatureMeasure
        Return ColumnType.Decimal
      Case IfcDate
        Return ColumnType.Text
      Case IfcDateTime
        Return ColumnType.Text
      Case IfcDayInMonthNumber
        Return ColumnType.Integer
      Case IfcDayInWeekNumber
        Return ColumnType.Integer
      Case IfcDescriptiveMeasure
        Return ColumnType.Text
      Case IfcDimensionCount
        Return ColumnType.Integer
      Case IfcDoseEquivalentMeasure
        Return ColumnType.Decimal
      Case IfcDuration
        Return ColumnType.Text
      Case IfcDynamicViscosityMeasure
        Return ColumnType.Decimal
      Case IfcElectricCapacitanceMeasure
        Return ColumnType.Decimal
      Case IfcElectricChargeMeasure
        Return ColumnType.Decimal
      Case IfcElectricConductanceMeasure
        Return ColumnType.Decimal
      Case IfcElectricCurrentMeasure
        Return ColumnType.Decimal
      Case IfcElectricResistanceMeasure
        Return ColumnType.Decimal
      Case IfcElectricVoltageMeasure
        Return ColumnType.Decimal
      Case IfcEnergyMeasure
        Return ColumnType.Decimal
      Case IfcFontStyle
        Return ColumnType.Text
      Case IfcFontVariant
        Return ColumnType.Text
      Case IfcFontWeight
        Return ColumnType.Text
      Case IfcForceMeasure
        Return ColumnType.Decimal
      Case IfcFrequencyMeasure
        Return ColumnType.Decimal
      Case IfcGloballyUniqueId
        Return ColumnType.Text
      Case IfcHeatFluxDensityMeasure
        Return ColumnType.Decimal
      Case IfcHeatingValueMeasure
        Return ColumnType.Decimal
      Case IfcIdentifier
        Return ColumnType.Text
      Case IfcIlluminanceMeasure
        Return ColumnType.Decimal
      Case IfcInductanceMeasure
        Return ColumnType.Decimal
      Case IfcInteger
        Return ColumnType.Integer
      Case IfcIntegerCountRateMeasure
        Return ColumnType.Integer
      Case IfcIonConcentrationMeasure
        Return ColumnType.Decimal
      Case IfcIsothermalMoistureCapacityMeasure
        Return ColumnType.Decimal
      Case IfcKinematicViscosityMeasure
        Return ColumnType.Decimal
      Case IfcLabel
        Return ColumnType.Text
      Case IfcLanguageId
        Return ColumnType.Text
      Case IfcLengthMeasure
        Return ColumnType.Decimal
      Case IfcLineIndex
        Return ColumnType.Integer
      Case IfcLinearForceMeasure
        Return ColumnType.Decimal
      Case IfcLinearMomentMeasure
        Return ColumnType.Decimal
      Case IfcLinearStiffnessMeasure
        Return ColumnType.Decimal
      Case IfcLinearVelocityMeasure
        Return ColumnType.Decimal
      Case IfcLogical
        Return ColumnType.Logical
      Case IfcLuminousFluxMeasure
        Return ColumnType.Decimal
      Case IfcLuminousIntensityDistributionMeasure
        Return ColumnType.Decimal
      Case IfcLuminousIntensityMeasure
        Return ColumnType.Decimal
      Case IfcMagneticFluxDensityMeasure
        Return ColumnType.Decimal
      Case IfcMagneticFluxMeasure
        Return ColumnType.Decimal
      Case IfcMassDensityMeasure
        Return ColumnType.Decimal
      Case IfcMassFlowRateMeasure
        Return ColumnType.Decimal
      Case IfcMassMeasure
        Return ColumnType.Decimal
      Case IfcMassPerLengthMeasure
        Return ColumnType.Decimal
      Case IfcModulusOfElasticityMeasure
        Return ColumnType.Decimal
      Case IfcModulusOfLinearSubgradeReactionMeasure
        Return ColumnType.Decimal
      Case IfcModulusOfRotationalSubgradeReactionMeasure
        Return ColumnType.Decimal
      Case IfcModulusOfSubgradeReactionMeasure
        Return ColumnType.Decimal
      Case IfcMoistureDiffusivityMeasure
        Return ColumnType.Decimal
      Case IfcMolecularWeightMeasure
        Return ColumnType.Decimal
      Case IfcMomentOfInertiaMeasure
        Return ColumnType.Decimal
      Case IfcMonetaryMeasure
        Return ColumnType.Decimal
      Case IfcMonthInYearNumber
        Return ColumnType.Integer
      Case IfcNonNegativeLengthMeasure
        Return ColumnType.Decimal
      Case IfcNormalisedRatioMeasure
        Return ColumnType.Real
      Case IfcNumericMeasure
        Return ColumnType.Real
      Case IfcPHMeasure
        Return ColumnType.Decimal
      Case IfcParameterValue
        Return ColumnType.Real
      Case IfcPlanarForceMeasure
        Return ColumnType.Decimal
      Case IfcPlaneAngleMeasure
        Return ColumnType.Decimal
      Case IfcPositiveInteger
        Return ColumnType.Integer
      Case IfcPositiveLengthMeasure
        Return ColumnType.Decimal
      Case IfcPositivePlaneAngleMeasure
        Return ColumnType.Decimal
      Case IfcPositiveRatioMeasure
        Return ColumnType.Real
      Case IfcPowerMeasure
        Return ColumnType.Decimal
      Case IfcPresentableText
        Return ColumnType.Text
      Case IfcPressureMeasure
        Return ColumnType.Decimal
      Case IfcPropertySetDefinitionSet
        Return ColumnType.Reference
      Case IfcRadioActivityMeasure
        Return ColumnType.Decimal
      Case IfcRatioMeasure
        Return ColumnType.Real
      Case IfcReal
        Return ColumnType.Real
      Case IfcRotationalFrequencyMeasure
        Return ColumnType.Decimal
      Case IfcRotationalMassMeasure
        Return ColumnType.Decimal
      Case IfcRotationalStiffnessMeasure
        Return ColumnType.Decimal
      Case IfcSectionModulusMeasure
        Return ColumnType.Decimal
      Case IfcSectionalAreaIntegralMeasure
        Return ColumnType.Decimal
      Case IfcShearModulusMeasure
        Return ColumnType.Decimal
      Case IfcSolidAngleMeasure
        Return ColumnType.Decimal
      Case IfcSoundPowerLevelMeasure
        Return ColumnType.Decimal
      Case IfcSoundPowerMeasure
        Return ColumnType.Decimal
      Case IfcSoundPressureLevelMeasure
        Return ColumnType.Decimal
      Case IfcSoundPressureMeasure
        Return ColumnType.Decimal
      Case IfcSpecificHeatCapacityMeasure
        Return ColumnType.Decimal
      Case IfcSpecularExponent
        Return ColumnType.Real
      Case IfcSpecularRoughness
        Return ColumnType.Real
      Case IfcTemperatureGradientMeasure
        Return ColumnType.Decimal
      Case IfcTemperatureRateOfChangeMeasure
        Return ColumnType.Decimal
      Case IfcText
        Return ColumnType.Text
      Case IfcTextAlignment
        Return ColumnType.Text
      Case IfcTextDecoration
        Return ColumnType.Text
      Case IfcTextFontName
        Return ColumnType.Text
      Case IfcTextTransformation
        Return ColumnType.Text
      Case IfcThermalAdmittanceMeasure
        Return ColumnType.Decimal
      Case IfcThermalConductivityMeasure
        Return ColumnType.Decimal
      Case IfcThermalExpansionCoefficientMeasure
        Return ColumnType.Decimal
      Case IfcThermalResistanceMeasure
        Return ColumnType.Decimal
      Case IfcThermalTransmittanceMeasure
        Return ColumnType.Decimal
      Case IfcThermodynamicTemperatureMeasure
        Return ColumnType.Decimal
      Case IfcTime
        Return ColumnType.Text
      Case IfcTimeMeasure
        Return ColumnType.Decimal
      ' As in GetResolvedType, IfcTimeStamp is the only date or time name that resolves to
      ' Integer; the others resolve to Text.
      Case IfcTimeStamp
        Return ColumnType.Integer
      Case IfcTorqueMeasure
        Return ColumnType.Decimal
      Case IfcURIReference
        Return ColumnType.Text
      Case IfcVaporPermeabilityMeasure
        Return ColumnType.Decimal
      Case IfcVolumeMeasure
        Return ColumnType.Decimal
      Case IfcVolumetricFlowRateMeasure
        Return ColumnType.Decimal
      Case IfcWarpingConstantMeasure
        Return ColumnType.Decimal
      Case IfcWarpingMomentMeasure
        Return ColumnType.Decimal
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
      Case IfcInteger
        Return NameOf(ColumnType.Integer)
      Case IfcReal
        ' IfcReal gives "Decimal" here, which agrees with GetResolvedType but not with
        ' GetResolvedDataType, where it resolves to Real.
        Return NameOf(ColumnType.Decimal)
      Case IfcBoolean
        Return NameOf(ColumnType.Boolean)
      Case IfcIdentifier
        Return NameOf(ColumnType.Text)
      Case IfcText
        Return NameOf(ColumnType.Text)
      Case IfcLabel
        Return NameOf(ColumnType.Text)
      Case IfcDescriptiveMeasure
        Return NameOf(ColumnType.Text)
      Case IfcLogical
        Return NameOf(ColumnType.Logical)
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
