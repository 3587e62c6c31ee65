' Maps a UnitType to a key and a display name, both returned through ByRef parameters. A caller
' passes two string variables and reads both after the call; their incoming values are ignored.
' For the listed members, the key matches the enum member's name. Any other value falls to the
' Else branch, where both outputs get the same resource string.
Imports Belritro.Simplebim.Application.Core.Resources
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
Public Class Units
    ''' <summary>
    ''' A private constructor blocks instances, leaving GetUnitKeyAndName as the only entry point.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every branch assigns both ByRef outputs, so neither keeps its prior value. For example,
    ''' UnitType.Slope gives key "Slope" and name "Slope Angle unit", so the key and the display
    ''' text can differ in wording.
    ''' </summary>
    Public Shared Sub GetUnitKeyAndName(ByVal unitType As UnitType, ByRef unitKey As String, ByRef unitName As String)
        Select Case unitType
            Case UnitType.Length
                unitName = "Length unit" : unitKey = "Length"
            Case UnitType.Area
                unitName = "Area unit" : unitKey = "Area"
            Case UnitType.Volume
                unitName = "Volume unit" : unitKey = "Volume"
            ' The three angle types get separate keys, so the radians-and-degrees, radians-only
            ' and degrees-only units stay distinct.
            Case UnitType.AngleRadAndDegrees
                unitName = "Angle (Radians, Degrees) unit" : unitKey = "AngleRadAndDegrees"
            Case UnitType.AngleRad
                unitName = "Angle (Radians only) unit" : unitKey = "AngleRad"
            Case UnitType.AngleDegrees
                unitName = "Angle (Degrees only) unit" : unitKey = "AngleDegrees"
            Case UnitType.Slope
                unitName = "Slope Angle unit" : unitKey = "Slope"
            Case UnitType.Time
                unitName = "Time unit" : unitKey = "Time"
            Case UnitType.MassDensity
                unitName = "Mass Density unit" : unitKey = "MassDensity"
            Case UnitType.Force
                unitName = "Force unit" : unitKey = "Force"
            Case UnitType.Mass
                unitName = "Mass unit" : unitKey = "Mass"
            Case UnitType.Pressure
                unitName = "Pressure unit" : unitKey = "Pressure"
            Case UnitType.ThermalExpansion
                unitName = "Thermal Expansion unit" : unitKey = "ThermalExpansion"
            Case UnitType.ElectricCurrent
                unitName = "Electric Current unit" : unitKey = "ElectricCurrent"
            Case UnitType.ElectricPotential
                unitName = "Electric Potential unit" : unitKey = "ElectricPotential"
            Case UnitType.ThermodynamicTemperature
                unitName = "Thermodynamic Temperature unit" : unitKey = "ThermodynamicTemperature"
            Case UnitType.LuminousIntensity
                unitName = "Luminous Intensity unit" : unitKey = "LuminousIntensity"
            Case UnitType.LinearDensity
                unitName = "Linear Density unit" : unitKey = "LinearDensity"
            Case UnitType.Crs
                unitName = "Crs unit" : unitKey = "Crs"
            ' A value with no Case lands here, and key and name become equal, both read from the
            ' resource string.
            Case Else 'Unknown
                unitName = Resources.Strings.UnitName_None : unitKey = Resources.Strings.UnitName_None
        End Select
    End Sub
End Class
End Namespace
