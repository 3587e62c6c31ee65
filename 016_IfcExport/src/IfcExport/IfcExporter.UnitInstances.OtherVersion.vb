' Creates and caches the IFC engine unit instances that the derived-unit exporters combine.
' GetOrCreateUnitInstance keeps one instance per unit definition in UnitScales, so repeated
' factors share a handle. CreateMeasureValueInstance expresses a unit through its default base
' unit and a conversion factor, linking the base unit's cached instance. TryGetSiUnitName maps a
' unit type to the enum name written into these instances.
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine
Imports Belritro.simplebim.Developer.Core.Units

' Members of IfcExporter that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

  ' Create DB unit object
  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function CreateMeasureValueInstance(ByVal unitDefinition As UnitDefinitionBase) As Long
    Dim measure As Long = 0
    Dim factor As Double = Double.NaN
    ' The base unit comes from CreateDefaultUnit; when it is Nothing, the base handle is 0 and no
    ' lookup is attempted.
    Dim baseUnitDefinition As UnitDefinitionBase = CreateDefaultUnit(unitDefinition)
    Dim baseUnit As Long = If(baseUnitDefinition Is Nothing, 0L, GetOrCreateUnitInstance(baseUnitDefinition))
    ' Returns 0 when no conversion factor can be found or no base instance exists; factor starts
    ' as NaN and only holds a number once the lookup succeeds.
    If Not TryGetConversionFactor(unitDefinition, baseUnitDefinition, factor) OrElse baseUnit = 0 Then
      Return measure
    End If
    measure = sdaiCreateInstanceBN(_modelHandle, "IFC4.CONVERSIONBASEDUNIT")
    Dim conversionFactor As Long = sdaiCreateADB(sdaiREAL, GetPinnedAddress(factor))
    ' Only a positive factor gets the extra type path; a zero or negative factor is reported, but
    ' the instance is still completed and returned.
    If factor > 0.0 Then
      sdaiPutADBTypePath(conversionFactor, 1L, CType(GetPackedAddress("4211"), IntPtr))
    Else
      Application.ReportError("oev <= 0D")
    End If
    sdaiPutAttrBN(measure, StringLookup.StringTable.GetString(42424), sdaiADB, conversionFactor)
    sdaiPutAttrBN(measure, StringLookup.StringTable.GetString(42456), sdaiINSTANCE, baseUnit)
    Return measure
  End Function

  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function GetOrCreateUnitInstance(ByVal unitDefinition As UnitDefinitionBase) As Long
    Dim unit As Long, label As String, typeName As String, siName As String
    siName = String.Empty
    typeName = String.Empty
    label = String.Empty
    ' A cache hit returns the stored handle, so each distinct definition is created at most once
    ' per exporter.
    If UnitScales.ContainsKey(unitDefinition) Then
      Return UnitScales(unitDefinition)
    End If
    unit = sdaiCreateInstanceBN(_modelHandle, "IFC4.MEASUREWITHUNIT")
    If unit = 0 Then
      Application.ReportError("uLn8l04ds4(" & unitDefinition.UnitType.ToString())
    End If
    ' The handle is cached before its attributes are set, even when it is 0, so a later call for
    ' the same definition returns that same value without retrying.
    UnitScales.Add(unitDefinition, unit)
    ' Each attribute is written only when its lookup succeeds, so an instance may end up with only
    ' some of the three attributes.
    If TryGetSiUnitName(unitDefinition, siName) Then
      sdaiPutAttrBN(unit, "Name", sdaiENUM, GetUtf8Address(siName))
    End If
    If TryGetDimensionalUnitName(unitDefinition, typeName) Then
      sdaiPutAttrBN(unit, "UnitType", sdaiENUM, GetUtf8Address(typeName))
    End If
    If TryGetUnitLabel(unitDefinition, label) Then
      sdaiPutAttrBN(unit, "UserDefinedType", sdaiENUM, GetUtf8Address(label))
    End If
    Return unit
  End Function

  <MethodImpl(MethodImplOptions.NoInlining)>
  Private Function TryGetSiUnitName(ByVal unitDefinition As UnitDefinitionBase, ByRef name As String) As Boolean
    ' Unlisted unit types return False and leave name unchanged. Callers then skip the name
    ' attribute or treat the unit as unusable. For example, Length gives METRE, while Mass gives
    ' GRAM rather than a kilogram name.
    Select Case unitDefinition.UnitType
      Case UnitType.Dimensionless
        name = StringLookup.StringTable.GetString(43142)
        Return True
      Case UnitType.Temperature
        name = "KELVIN"
        Return True
      Case UnitType.Time
        name = "SECONDS"
        Return True
      Case UnitType.Length
        name = "METRE"
        Return True
      Case UnitType.Area
        name = "SQUARE_METRE"
        Return True
      Case UnitType.Volume
        name = "CUBIC_METRE"
        Return True
      Case UnitType.Mass
        name = "GRAM"
        Return True
      Case UnitType.Power
        name = "WATT"
        Return True
      Case UnitType.ElectricCurrent
        name = StringLookup.StringTable.GetString(43092)
        Return True
      Case UnitType.SolidAngleUnit
        name = StringLookup.StringTable.GetString(43120)
        Return True
      Case UnitType.Angle
        name = "RADIAN"
        Return True
      Case UnitType.Frequency
        name = StringLookup.StringTable.GetString(43296)
        Return True
      Case UnitType.Pressure
        name = StringLookup.StringTable.GetString(43336)
        Return True
      Case UnitType.Force
        name = StringLookup.StringTable.GetString(43388)
        Return True
      Case UnitType.ElectricVoltage
        name = StringLookup.StringTable.GetString(43436)
        Return True
    End Select
    Return False
  End Function

End Class
End Namespace
