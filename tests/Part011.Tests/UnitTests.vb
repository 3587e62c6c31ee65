Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Units
Imports Xunit

Public Class UnitTests

    <Fact>
    Public Sub UnitKeyAndNameForAListedTypeAndTheResourceNameForOthers()
        Dim key As String = Nothing, name As String = Nothing
        Units.GetUnitKeyAndName(UnitType.AngleRad, key, name)
        Assert.Equal("AngleRad", key)
        Assert.Equal("Angle (Radians only) unit", name)

        Units.GetUnitKeyAndName(UnitType.Other, key, name)
        Assert.Equal("None", key)
        Assert.Equal("None", name)
    End Sub

End Class
