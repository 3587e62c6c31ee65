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
    End Sub

End Class
