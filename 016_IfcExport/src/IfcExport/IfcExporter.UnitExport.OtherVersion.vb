' Builds derived-unit instances in the IFC engine model for compound quantities (thermal
' transmittance, linear velocity, volumetric flow rate and pressure), plus a general ExportUnit
' for single quantity kinds. Each compound exporter creates the derived unit and one element
' instance per factor. It then resolves each factor's unit through GetOrCreateUnitInstance. Only
' when every handle is non-zero and TryGetSiUnitName succeeds does it fill the elements, append
' them to the derived unit's aggregate and set its enum name. Every other path reports an error
' and returns 0, so callers read 0 as "no unit". ExportUnit instead pairs a seven-exponent
' dimension instance with a conversion factor built for the model's current unit of that kind.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports StringLookup

' Members of IfcExporter that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

        Private Function ExportThermalTransmittance(ByVal unitDefinition As UnitDefinitionBase) As Long
            Dim unitName As String = String.Empty
            Dim derivedUnit As Long = 0
            Dim elementList As Long = 0
            Dim powerElement As Long = 0
            Dim temperatureElement As Long = 0
            Dim areaElement As Long = 0
            Dim powerHandle As Long = 0
            Dim temperatureHandle As Long = 0
            Dim areaHandle As Long = 0

            ' Only a ThermalTransmittanceUnit is accepted; any other definition goes straight to
            ' the error report at the end and yields 0.
            If TypeOf unitDefinition Is ThermalTransmittanceUnit Then
                Dim thermalUnit As ThermalTransmittanceUnit = CType(unitDefinition, ThermalTransmittanceUnit)
                derivedUnit = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40442))
                powerElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40474))
                temperatureElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40520))
                areaElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40566))
                ' The factor units come from the shared cache, so a power, temperature or area
                ' unit already exported elsewhere reuses its existing instance instead of creating
                ' a duplicate.
                powerHandle = GetOrCreateUnitInstance(thermalUnit.PowerUnit)
                temperatureHandle = GetOrCreateUnitInstance(thermalUnit.TemperatureUnit)
                areaHandle = GetOrCreateUnitInstance(thermalUnit.AreaUnit)

                ' All three factor handles must be non-zero and the definition must map to an SI
                ' name; if any one fails, nothing is written into the created instances.
                If powerHandle <> 0 AndAlso temperatureHandle <> 0 AndAlso areaHandle <> 0 AndAlso TryGetSiUnitName(unitDefinition, unitName) Then
                    ' Each element pairs a unit handle with a signed integer: +1 for power and -1
                    ' for temperature and area. This yields power per temperature per area, for
                    ' example watts per kelvin per square metre.
                    IfcEngine.sdaiPutAttrBN(powerElement, StringTable.GetString(40612), sdaiINSTANCE, powerHandle)
                    IfcEngine.sdaiPutAttrBN(powerElement, StringTable.GetString(40624), sdaiINTEGER, GetPinnedAddress(1))
                    IfcEngine.sdaiPutAttrBN(temperatureElement, StringTable.GetString(40644), sdaiINSTANCE, temperatureHandle)
                    IfcEngine.sdaiPutAttrBN(temperatureElement, StringTable.GetString(40656), sdaiINTEGER, GetPinnedAddress(-1))
                    IfcEngine.sdaiPutAttrBN(areaElement, StringTable.GetString(40676), sdaiINSTANCE, areaHandle)
                    IfcEngine.sdaiPutAttrBN(areaElement, StringTable.GetString(40688), sdaiINTEGER, GetPinnedAddress(-1))
                    ' The elements are appended in the fixed order power, temperature, area, after
                    ' their attributes are set, so the aggregate only ever holds filled elements.
                    elementList = IfcEngine.sdaiCreateAggrBN(derivedUnit, StringTable.GetString(40708))
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, powerElement)
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, temperatureElement)
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, areaElement)
                    IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(40728), sdaiENUM, GetPackedAddress(unitName))
                    Return derivedUnit
                End If
            End If

            ' Reached when the type check fails or when any handle or the SI name lookup fails.
            Application.ReportError(StringTable.GetString(40748))
            Return 0
        End Function

        Private Function ExportLinearVelocity(ByVal unitDefinition As UnitDefinitionBase) As Long
            Dim unitName As String = String.Empty
            Dim derivedUnit As Long = 0
            Dim elementList As Long = 0
            Dim lengthElement As Long = 0
            Dim timeElement As Long = 0
            Dim lengthHandle As Long = 0
            Dim timeHandle As Long = 0

            ' Only a LinearVelocityUnit is accepted; other definitions fall through to the error
            ' report and return 0.
            If TypeOf unitDefinition Is LinearVelocityUnit Then
                Dim velocityUnit As LinearVelocityUnit = CType(unitDefinition, LinearVelocityUnit)
                derivedUnit = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40836))
                lengthElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40868))
                timeElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(40914))
                lengthHandle = GetOrCreateUnitInstance(velocityUnit.LengthUnit)
                timeHandle = GetOrCreateUnitInstance(velocityUnit.TimeUnit)

                ' Length and time handles plus the SI name must all be available before any
                ' attribute is written.
                If lengthHandle <> 0 AndAlso timeHandle <> 0 AndAlso TryGetSiUnitName(unitDefinition, unitName) Then
                    IfcEngine.sdaiPutAttrBN(lengthElement, StringTable.GetString(40960), sdaiINSTANCE, lengthHandle)
                    ' The length element is written with +1 and the time element with -1, giving
                    ' length per time, for example metres per second.
                    IfcEngine.sdaiPutAttrBN(lengthElement, StringTable.GetString(40972), sdaiINTEGER, GetPinnedAddress(1))
                    IfcEngine.sdaiPutAttrBN(timeElement, StringTable.GetString(40992), sdaiINSTANCE, timeHandle)
                    IfcEngine.sdaiPutAttrBN(timeElement, StringTable.GetString(41004), sdaiINTEGER, GetPinnedAddress(-1))
                    ' The aggregate receives length first, then time.
                    elementList = IfcEngine.sdaiCreateAggrBN(derivedUnit, StringTable.GetString(41024))
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, lengthElement)
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, timeElement)
                    IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(41044), sdaiENUM, GetUtf8Address(unitName))
                    Return derivedUnit
                End If
            End If

            ' Covers both a wrong definition type and a missing handle or SI name.
            Application.ReportError(StringTable.GetString(41064))
            Return 0
        End Function

        Private Function ExportVolumetricFlowrate(ByVal unitDefinition As UnitDefinitionBase) As Long
            Dim unitName As String = String.Empty
            Dim derivedUnit As Long = 0
            Dim elementList As Long = 0
            Dim volumeElement As Long = 0
            Dim timeElement As Long = 0
            Dim volumeHandle As Long = 0
            Dim timeHandle As Long = 0

            ' Only a VolumetricFlowrateUnit is accepted; other definitions report an error and
            ' return 0.
            If TypeOf unitDefinition Is VolumetricFlowrateUnit Then
                Dim flowrateUnit As VolumetricFlowrateUnit = CType(unitDefinition, VolumetricFlowrateUnit)
                derivedUnit = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(41140))
                volumeElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(41172))
                timeElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(41218))
                volumeHandle = GetOrCreateUnitInstance(flowrateUnit.VolumeUnit)
                timeHandle = GetOrCreateUnitInstance(flowrateUnit.TimeUnit)

                ' Volume and time handles plus the SI name gate the writes, as in the other
                ' compound exporters.
                If volumeHandle <> 0 AndAlso timeHandle <> 0 AndAlso TryGetSiUnitName(unitDefinition, unitName) Then
                    IfcEngine.sdaiPutAttrBN(volumeElement, StringTable.GetString(41264), sdaiINSTANCE, volumeHandle)
                    ' The volume element carries +1 and the time element -1, so the unit reads as
                    ' volume per time, for example cubic metres per second.
                    IfcEngine.sdaiPutAttrBN(volumeElement, StringTable.GetString(41276), sdaiINTEGER, GetPinnedAddress(1))
                    IfcEngine.sdaiPutAttrBN(timeElement, StringTable.GetString(41296), sdaiINSTANCE, timeHandle)
                    IfcEngine.sdaiPutAttrBN(timeElement, StringTable.GetString(41308), sdaiINTEGER, GetPinnedAddress(-1))
                    elementList = IfcEngine.sdaiCreateAggrBN(derivedUnit, StringTable.GetString(41328))
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, volumeElement)
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, timeElement)
                    IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(41348), sdaiENUM, GetUtf8Address(unitName))
                    Return derivedUnit
                End If
            End If

            ' Reached for a wrong type, a zero handle or an unmapped SI name.
            Application.ReportError(StringTable.GetString(41368))
            Return 0
        End Function

        Private Function ExportPressure(ByVal unitDefinition As UnitDefinitionBase) As Long
            Dim unitName As String = String.Empty
            Dim derivedUnit As Long = 0
            Dim elementList As Long = 0
            Dim pressureElement As Long = 0
            Dim pressureHandle As Long = 0
            Dim pressureDefinition As PressureUnit = Nothing

            ' Only a SoundPressureUnit is accepted, and it is expressed through a plain pressure
            ' unit.
            If TypeOf unitDefinition Is SoundPressureUnit Then
                Dim soundUnit As SoundPressureUnit = CType(unitDefinition, SoundPressureUnit)
                Dim soundUnitName As SoundPressureUnitName = soundUnit.UnitName
                ' Only the Pascal name maps to a PressureUnit; for any other sound pressure name,
                ' pressureDefinition stays Nothing when it is passed to GetOrCreateUnitInstance.
                If soundUnitName = SoundPressureUnitName.Pascal Then
                    pressureDefinition = New PressureUnit(PressureUnitName.Pascal)
                End If

                derivedUnit = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(41452))
                pressureElement = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(41484))
                pressureHandle = GetOrCreateUnitInstance(pressureDefinition)

                ' Pressure has a single element, so only one handle plus the SI name gate the
                ' writes.
                If pressureHandle <> 0 AndAlso TryGetSiUnitName(unitDefinition, unitName) Then
                    IfcEngine.sdaiPutAttrBN(pressureElement, StringTable.GetString(41530), sdaiINSTANCE, pressureHandle)
                    ' The single pressure element carries exponent +1, so the derived unit is
                    ' dimensionally that pressure unit.
                    IfcEngine.sdaiPutAttrBN(pressureElement, StringTable.GetString(41542), sdaiINTEGER, GetPinnedAddress(1))
                    elementList = IfcEngine.sdaiCreateAggrBN(derivedUnit, StringTable.GetString(41562))
                    IfcEngine.sdaiAppend(elementList, sdaiINSTANCE, pressureElement)
                    IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(41582), sdaiENUM, GetUtf8Address(unitName))
                    Return derivedUnit
                End If
            End If

            ' Reached for a non-sound-pressure definition or when the handle or SI name is
            ' missing.
            Application.ReportError(StringTable.GetString(41602))
            Return 0
        End Function

        ''' <summary>
        ''' Builds a unit for one of eight basic kinds from a dimension instance and a conversion
        ''' factor taken from the model's current unit of the same kind. The SI name and label are
        ''' then added when they can be resolved.
        ''' </summary>
        Private Function ExportUnit(ByVal unitDefinition As UnitDefinitionBase) As Long
            Dim derivedUnit As Long = 0
            Dim dimensions As Long = 0
            Dim conversionFactor As Long = 0
            Dim unitName As String = String.Empty
            Dim unitLabel As String = String.Empty

            derivedUnit = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(41676))
            ' If the engine cannot create the instance, the method reports the unit type and stops
            ' before any dimension or factor instance is made.
            If derivedUnit = 0 Then
                Application.ReportError(StringTable.GetString(41724) & unitDefinition.UnitType.ToString())
                Return 0
            End If

            ' The seven integers are dimensional exponents, with length first, mass second, time
            ' third and temperature fifth. For example, Area passes 2 in the first slot and Volume
            ' passes 3, while Power and Angle pass all zeros.
            Select Case unitDefinition.UnitType
                Case UnitType.Mass
                    dimensions = CreateComplexUnitInstance(0, 1, 0, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.MassUnit)
                Case UnitType.Power
                    dimensions = CreateComplexUnitInstance(0, 0, 0, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.PowerUnit)
                Case UnitType.ThermodynamicTemperature
                    dimensions = CreateComplexUnitInstance(0, 0, 0, 0, 1, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.TemperatureUnit)
                Case UnitType.Time
                    dimensions = CreateComplexUnitInstance(0, 0, 1, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.TimeUnit)
                Case UnitType.Volume
                    dimensions = CreateComplexUnitInstance(3, 0, 0, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.VolumeUnit)
                Case UnitType.Angle
                    dimensions = CreateComplexUnitInstance(0, 0, 0, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.AngleUnit)
                Case UnitType.Area
                    dimensions = CreateComplexUnitInstance(2, 0, 0, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.AreaUnit)
                Case UnitType.Length
                    dimensions = CreateComplexUnitInstance(1, 0, 0, 0, 0, 0, 0)
                    conversionFactor = CreateMeasureValueInstance(_model.Units.LengthUnit)
            End Select

            ' Unit types without a case here leave both handles at 0, so they skip the writes and
            ' end at the formatted error report below.
            If dimensions <> 0 AndAlso conversionFactor <> 0 Then
                IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(41786), sdaiINSTANCE, dimensions)
                IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(41810), sdaiINSTANCE, conversionFactor)
                ' The SI name and the label are optional; a unit lacking either is still returned
                ' with its dimensions and conversion factor set.
                If TryGetSiUnitName(unitDefinition, unitName) Then
                    IfcEngine.sdaiPutAttrBN(derivedUnit, StringTable.GetString(41846), sdaiENUM, GetUtf8Address(unitName))
                End If
                If TryGetUnitLabel(unitDefinition, unitLabel) Then
                    PutStringAttribute(derivedUnit, StringTable.GetString(41866), unitLabel)
                End If
                Return derivedUnit
            End If

            ' The message is formatted with the unit type, so the report names which kind could
            ' not be exported.
            Application.ReportError(String.Format(StringTable.GetString(41878), unitDefinition.UnitType))
            Return 0
        End Function

End Class
End Namespace
