Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine
Imports Belritro.simplebim.Developer.Core.Units

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

  ''' <summary>
  ''' Returns False with an error report in two cases: there is no base unit, or UnitUtility says
  ''' the pair cannot convert. Both reports append the unit's UnitType to the same message text. On
  ''' success, the factor converts from unit to baseUnit.
  ''' </summary>
  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function TryGetConversionFactor(ByVal unit As UnitDefinitionBase, ByVal baseUnit As UnitDefinitionBase, ByRef factor As Double) As Boolean
    ' Nothing here means CreateDefaultUnit has no base unit for this kind.
    If baseUnit Is Nothing Then
      Application.ReportError("Application.UnitUtility.CanConvertMeasureValue(o, [as])" & unit.UnitType.ToString())
      Return False
    End If
    ' The convertibility check comes first, so GetConversionFactor is only called for pairs that
    ' UnitUtility accepts.
    If Not Application.UnitUtility.CanConvertMeasureValue(unit, baseUnit) Then
      Application.ReportError("Application.UnitUtility.CanConvertMeasureValue(o, [as])" & unit.UnitType.ToString())
      Return False
    End If
    ' The factor is assigned only on success. On failure the caller's value stays as it was, which
    ' is NaN in CreateMeasureValueInstance.
    factor = Application.UnitUtility.GetConversionFactor(unit, baseUnit)
    Return True
  End Function


  ''' <summary>
  ''' Builds a fresh base-unit object for the unit's kind on every call, which
  ''' TryGetConversionFactor then takes as its baseUnit. Area and volume reuse
  ''' DimensionalUnitName.Metre, so square and cubic metres are expressed as an AreaUnit or
  ''' VolumeUnit with a metre name. For example, an AreaUnit in inches gets AreaUnit(Metre) as its
  ''' base.
  ''' </summary>
  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function CreateDefaultUnit(ByVal unit As UnitDefinitionBase) As UnitDefinitionBase
    ' Kinds not listed get no base unit, so no conversion-based unit is written for them.
    Select Case unit.UnitType
      Case UnitType.Angle
        Return New AngleUnit(AngleUnitName.Radian)
      Case UnitType.Area
        Return New AreaUnit(DimensionalUnitName.Metre)
      Case UnitType.Length
        Return New LengthUnit(DimensionalUnitName.Metre)
      Case UnitType.Mass
        Return New MassUnit(MassUnitName.Kilogram)
      Case UnitType.Power
        Return New PowerUnit(PowerUnitName.Watt)
      Case UnitType.Temperature
        Return New TemperatureUnit(TemperatureUnitName.Kelvin)
      Case UnitType.Time
        Return New TimeUnit(TimeUnitName.Second)
      Case UnitType.Volume
        Return New VolumeUnit(DimensionalUnitName.Metre)
      Case Else
        Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Creates a DERIVEDUNIT instance in the model behind _modelHandle and writes the seven
  ''' arguments, in order, as named attributes. Each value is passed by address. Name and
  ''' DefinitionalValues go through GetPinnedHandleAddress with Me, and the others go through
  ''' GetPinnedAddress. The handle from sdaiCreateInstanceBN is returned as is.
  ''' </summary>
  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function CreateComplexUnitInstance(ByVal elements As Long, ByVal unitName As Long, ByVal userDefinedType As Long, ByVal additionalValue As Long, ByVal unitType As Long, ByVal description As Long, ByVal definitionalValues As Long) As Long
    Dim unit As Long
    unit = sdaiCreateInstanceBN(_modelHandle, "IFC4.DERIVEDUNIT")
    sdaiPutAttrBN(unit, "Elements", sdaiINTEGER, GetPinnedAddress(elements))
    sdaiPutAttrBN(unit, "Name", sdaiINTEGER, GetPinnedHandleAddress(Me, unitName))
    sdaiPutAttrBN(unit, "UserDefinedType", sdaiINTEGER, GetPinnedAddress(userDefinedType))
    ' The attribute name comes from the string table rather than a literal.
    sdaiPutAttrBN(unit, StringLookup.StringTable.GetString(42624), sdaiINTEGER, GetPinnedAddress(additionalValue))
    sdaiPutAttrBN(unit, "UnitType", sdaiINTEGER, GetPinnedAddress(unitType))
    sdaiPutAttrBN(unit, "Description", sdaiINTEGER, GetPinnedAddress(description))
    sdaiPutAttrBN(unit, "DefinitionalValues", sdaiINTEGER, GetPinnedHandleAddress(Me, definitionalValues))
    Return unit
  End Function



  ''' <summary>
  ''' Tests the unit's runtime type in a fixed order: length, area, volume, mass, power, pressure,
  ''' force, electric current. The first type that matches decides the result. name is written only
  ''' on a True return, so on False the caller's value stays as it was. For example,
  ''' LengthUnit(Inch) gives "LENGTHIMPERIAL" and True.
  ''' </summary>
  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function TryGetDimensionalUnitName(ByVal unit As UnitDefinitionBase, ByRef name As String) As Boolean
    ' Within each kind, only the listed unit names map. Any other name returns False, and the
    ' UnitType attribute is then left unset.
    If TypeOf unit Is LengthUnit Then
      Select Case CType(unit, LengthUnit).UnitName
        Case DimensionalUnitName.Metre
          name = "LENGTHMETRIC"
          Return True
        Case DimensionalUnitName.Inch
          name = "LENGTHIMPERIAL"
          Return True
      End Select
      Return False
    End If
    If TypeOf unit Is AreaUnit Then
      Select Case CType(unit, AreaUnit).UnitName
        Case DimensionalUnitName.Inch
          name = "AREAIMPERIAL"
          Return True
        Case DimensionalUnitName.Metre
          name = "AREAMETRIC"
          Return True
      End Select
      Return False
    End If
    If TypeOf unit Is VolumeUnit Then
      Select Case CType(unit, VolumeUnit).UnitName
        Case DimensionalUnitName.Metre
          name = "GEOMETRIC"
          Return True
        Case DimensionalUnitName.Inch
          name = "PRODUCTION_TIME"
          Return True
      End Select
      Return False
    End If
    ' Only gram and pound map for mass, and both names come from the string table. Kilogram, for
    ' instance, returns False.
    If TypeOf unit Is MassUnit Then
      Select Case CType(unit, MassUnit).UnitName
        Case MassUnitName.Gram
          name = StringLookup.StringTable.GetString(43558)
          Return True
        Case MassUnitName.Pound
          name = StringLookup.StringTable.GetString(43570)
          Return True
      End Select
      Return False
    End If
    If TypeOf unit Is PowerUnit Then
      Dim n As PowerUnitName = CType(unit, PowerUnit).UnitName
      ' Power, pressure, force and current map only one unit name each. All other names of these
      ' kinds return False.
      If n <> PowerUnitName.Kilowatt Then
        Return False
      End If
      ' Kilowatt power and ampere current both produce "ELECTRICAL", so the name alone does not
      ' show which kind was mapped.
      name = "ELECTRICAL"
      Return True
    End If
    If TypeOf unit Is PressureUnit Then
      Dim n As PressureUnitName = CType(unit, PressureUnit).UnitName
      If n <> PressureUnitName.Pascal Then
        Return False
      End If
      name = "VACUUMMETRIC"
      Return True
    End If
    If TypeOf unit Is ForceUnit Then
      Dim n As ForceUnitName = CType(unit, ForceUnit).UnitName
      If n <> ForceUnitName.Newton Then
        Return False
      End If
      name = "FORCEMETRIC"
      Return True
    End If
    If TypeOf unit Is ElectricCurrentUnit Then
      Dim n As ElectricCurrentUnitName = CType(unit, ElectricCurrentUnit).UnitName
      If n <> ElectricCurrentUnitName.Ampere Then
        Return False
      End If
      name = "ELECTRICAL"
      Return True
    End If
    ' Reached by any type not tested above, such as AngleUnit, TimeUnit or TemperatureUnit. name
    ' is left untouched.
    Return False
  End Function
End Class
End Namespace
