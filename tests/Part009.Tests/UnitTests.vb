Imports System.Globalization
Imports System.Threading
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Units
Imports Xunit

Public Class UnitTests

    <Fact>
    Public Sub UnitUtilityConvertsAndFormatsMeasureValues()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim units As UnitUtility = Application.UnitUtility
        Dim metre As UnitDefinitionBase = units.GetUnitDefinition("m")

        Assert.Equal(New LengthUnit(DimensionalUnitName.Metre), metre)
        Assert.Equal(1500.0, units.ConvertMeasureValue(1.5, metre, New LengthUnit(DimensionalUnitName.Millimetre)), 9)
        Assert.Equal("1.235 m", units.MeasureValueString(1.23456, metre))
        ' 5.28125 ft is 5 ft 3 3/8 in: feet print as feet, whole inches and a fraction of an inch.
        Assert.Equal("5' 3 3/8""", units.MeasureValueString(5.28125, New LengthUnit(DimensionalUnitName.Foot)))
        Assert.Equal("0 3/8""", units.MeasureValueString(0.375, New LengthUnit(DimensionalUnitName.Inch)))
        ' Five feet and half an inch keeps the half inch.
        Assert.Equal("5' 0 1/2""", units.MeasureValueString(5 + 0.5 / 12, New LengthUnit(DimensionalUnitName.Foot)))
    End Sub

    ' The conversions the importers, templates and layers ask for: temperature scales by their
    ' formulas, areas by the square of the length factor, and no conversion between unit types
    ' (the value comes back unchanged).
    <Fact>
    Public Sub ConversionsFollowTheUnitKind()
        Dim units As UnitUtility = Application.UnitUtility
        Dim celsius As New TemperatureUnit(TemperatureUnitName.Celcius)

        Assert.Equal(68.0, units.ConvertMeasureValue(20, celsius, New TemperatureUnit(TemperatureUnitName.Farenheit)), 9)
        Assert.Equal(26.85, units.ConvertMeasureValue(300, New TemperatureUnit(TemperatureUnitName.Kelvin), celsius), 9)
        Assert.Equal(2500000.0, units.ConvertMeasureValue(2.5, New AreaUnit(DimensionalUnitName.Metre), New AreaUnit(DimensionalUnitName.Millimetre)), 6)
        Assert.False(units.CanConvertMeasureValue(celsius, New LengthUnit(DimensionalUnitName.Metre)))
        Assert.Equal(7.0, units.ConvertMeasureValue(7, celsius, New LengthUnit(DimensionalUnitName.Metre)))
    End Sub

End Class
