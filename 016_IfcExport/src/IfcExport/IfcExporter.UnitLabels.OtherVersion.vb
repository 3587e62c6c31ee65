Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Collections
Imports Belritro.simplebim.Developer.Core.IO
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.QueryData
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Application.BackEnd.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine
Imports Geometry

' Members of IfcExporter that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' Returns the unit-kind label, not the unit's own name, so several names share one label:
    ''' DEGREE and RADIAN both give PLANEANGLEUNIT. For a unit type or name not listed, it returns
    ''' False and leaves label as it was.
    ''' </summary>
    Private Function TryGetUnitLabel(ByVal unit As Units.UnitDefinitionBase, ByRef label As String) As Boolean
        ' The branches test the runtime class of the unit, and the first one that matches decides
        ' the result. A Nothing unit matches no TypeOf test, so it falls through to the final
        ' Return False.
        If TypeOf unit Is Units.AngleUnit Then
            ' DirectCast cannot fail here because the TypeOf test above has already matched. An
            ' angle name other than the two listed leaves the Select, skips every ElseIf and
            ' reaches the final Return False.
            Select Case DirectCast(unit, Units.AngleUnit).UnitName
                Case Units.AngleUnitName.DEGREE : label = "PLANEANGLEUNIT" : Return True
                Case Units.AngleUnitName.RADIAN : label = "PLANEANGLEUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.MassUnit Then
            ' Each mapped case returns straight away, so the label is written only on a match and
            ' never partly set. The caller in GetOrCreateUnitInstance writes UserDefinedType only
            ' when this function returns True.
            Select Case DirectCast(unit, Units.MassUnit).UnitName
                Case Units.MassUnitName.KILOGRAM : label = "MASSUNIT" : Return True
                Case Units.MassUnitName.POUND : label = "MASSUNIT" : Return True
                Case Units.MassUnitName.SLUG : label = "MASSUNIT" : Return True
                Case Units.MassUnitName.METRICTON : label = "MASSUNIT" : Return True
                Case Units.MassUnitName.GRAM : label = "" : Return True
            End Select
        ElseIf TypeOf unit Is Units.PowerUnit Then
            ' KILOWATT_HOUR is an energy name but sits in the power class, and it is labelled by
            ' that class, not by its name.
            Select Case DirectCast(unit, Units.PowerUnit).UnitName
                Case Units.PowerUnitName.WATT : label = "POWERUNIT" : Return True
                Case Units.PowerUnitName.KILOWATT_HOUR : label = "POWERUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.PressureUnit Then
            ' A pressure unit with any name other than PASCAL or TECHNICAL_ATMOSPHERE returns
            ' False, even though its class matched.
            Select Case DirectCast(unit, Units.PressureUnit).UnitName
                Case Units.PressureUnitName.PASCAL : label = "PRESSUREUNIT" : Return True
                Case Units.PressureUnitName.TECHNICAL_ATMOSPHERE : label = "PRESSUREUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.ForceUnit Then
            ' NEWTON and KILOGRAM_FORCE get the same label, so the label alone cannot tell them
            ' apart.
            Select Case DirectCast(unit, Units.ForceUnit).UnitName
                Case Units.ForceUnitName.NEWTON : label = "FORCEUNIT" : Return True
                Case Units.ForceUnitName.KILOGRAM_FORCE : label = "FORCEUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.ElectricCurrentUnit Then
            ' Only the two listed current names are mapped. Every other current name leaves label
            ' unchanged.
            Select Case DirectCast(unit, Units.ElectricCurrentUnit).UnitName
                Case Units.ElectricCurrentUnitName.AMPERE : label = "ELECTRICCURRENTUNIT" : Return True
                Case Units.ElectricCurrentUnitName.MILLIAMPERE : label = "ELECTRICCURRENTUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.TimeUnit Then
            ' Time has a single mapped name. A time unit in any other name, such as minutes,
            ' returns False.
            Select Case DirectCast(unit, Units.TimeUnit).UnitName
                Case Units.TimeUnitName.SECOND : label = "TIMEUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.TemperatureUnit Then
            ' Both temperature names give the thermodynamic label, so a Celsius unit is labelled
            ' the same way as a Kelvin unit.
            Select Case DirectCast(unit, Units.TemperatureUnit).UnitName
                Case Units.TemperatureUnitName.KELVIN : label = "THERMODYNAMICTEMPERATUREUNIT" : Return True
                Case Units.TemperatureUnitName.CELCIUS : label = "THERMODYNAMICTEMPERATUREUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.LengthUnit Then
            ' Length, area and volume all switch on the shared DimensionalUnitName values, so the
            ' same name gives a different label depending on the class. For example, METRE gives
            ' LENGTHUNIT for a LengthUnit, AREAUNIT for an AreaUnit and VOLUMEUNIT for a
            ' VolumeUnit.
            Select Case DirectCast(unit, Units.LengthUnit).UnitName
                Case Units.DimensionalUnitName.INCH : label = "LENGTHUNIT" : Return True
                Case Units.DimensionalUnitName.FOOT : label = "LENGTHUNIT" : Return True
                Case Units.DimensionalUnitName.METRE : label = "LENGTHUNIT" : Return True
                Case Units.DimensionalUnitName.MILE : label = "LENGTHUNIT" : Return True
                Case Units.DimensionalUnitName.MILLIMETRE : label = "LENGTHUNIT" : Return True
                Case Units.DimensionalUnitName.CENTIMETRE : label = "LENGTHUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.AreaUnit Then
            ' The area branch is reached only when the unit is not a LengthUnit, because the
            ' length test comes first in the chain.
            Select Case DirectCast(unit, Units.AreaUnit).UnitName
                Case Units.DimensionalUnitName.INCH : label = "AREAUNIT" : Return True
                Case Units.DimensionalUnitName.FOOT : label = "AREAUNIT" : Return True
                Case Units.DimensionalUnitName.METRE : label = "AREAUNIT" : Return True
                Case Units.DimensionalUnitName.MILE : label = "AREAUNIT" : Return True
                Case Units.DimensionalUnitName.MILLIMETRE : label = "SIAreaUnit" : Return True
                Case Units.DimensionalUnitName.CENTIMETRE : label = "AREAUNIT" : Return True
            End Select
        ElseIf TypeOf unit Is Units.VolumeUnit Then
            ' The volume branch checks the same six dimensional names as length and area. A name
            ' outside those six returns False.
            Select Case DirectCast(unit, Units.VolumeUnit).UnitName
                Case Units.DimensionalUnitName.INCH : label = "AREAUNIT" : Return True
                Case Units.DimensionalUnitName.FOOT : label = "VOLUMEUNIT" : Return True
                Case Units.DimensionalUnitName.METRE : label = "VOLUMEUNIT" : Return True
                Case Units.DimensionalUnitName.MILE : label = "AREAUNIT" : Return True
                Case Units.DimensionalUnitName.MILLIMETRE : label = "VOLUMEUNIT" : Return True
                Case Units.DimensionalUnitName.CENTIMETRE : label = "AREAUNIT" : Return True
            End Select
        End If
        ' Reached for any unit class not tested above, or for a listed class whose name has no
        ' case. The ByRef label keeps whatever value the caller passed in, for example
        ' String.Empty from GetOrCreateUnitInstance.
        Return False
    End Function

End Class
End Namespace
