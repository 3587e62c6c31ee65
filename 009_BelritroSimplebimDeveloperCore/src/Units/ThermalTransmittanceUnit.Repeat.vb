' Describes a thermal transmittance unit as a combination of a power unit, an area unit and a
' temperature unit. Equality, hashing and the displayed symbol are all built from those three
' parts, so two instances match only when every part matches.
Imports Belritro.simplebim.Developer.Core.Properties

Namespace Units

    ''' <summary>
    ''' Unit Class for Thermal Transmittance.
    ''' </summary>
    Public NotInheritable Class ThermalTransmittanceUnit
        Inherits CompoundUnit

        Public ReadOnly Property PowerUnit() As PowerUnit
            Get
                Return _powerUnit
            End Get
        End Property
        Private _powerUnit As PowerUnit

        Public ReadOnly Property AreaUnit() As AreaUnit
            Get
                Return _areaUnit
            End Get
        End Property
        Private _areaUnit As AreaUnit

        Public ReadOnly Property TemperatureUnit() As TemperatureUnit
            Get
                Return _temperatureUnit
            End Get
        End Property
        Private _temperatureUnit As TemperatureUnit

#Region "Implementation of Abstract Members of UnitDefinitionBase"

        Protected Overrides Function GetHashCodeInternal() As Integer
            ' XOR of the unit type and the three part hashes. Equal parts give equal hashes, so
            ' instances that EqualsInternal treats as equal always hash alike.
            Return Me.UnitType Xor Me.PowerUnit.GetHashCode() _
                Xor Me.AreaUnit.GetHashCode() Xor Me.TemperatureUnit.GetHashCode()
        End Function

        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            ' The type test comes first so the cast below cannot fail. The comparison then stops
            ' at the first part that differs.
            If TypeOf other IsNot ThermalTransmittanceUnit Then Return False
            Dim otherUnit As ThermalTransmittanceUnit = CType(other, ThermalTransmittanceUnit)
            If Not Me.PowerUnit.Equals(otherUnit.PowerUnit) Then Return False
            If Not Me.AreaUnit.Equals(otherUnit.AreaUnit) Then Return False

            Return Me.TemperatureUnit.Equals(otherUnit.TemperatureUnit)
        End Function

        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                ' The resource format string receives the power, area and temperature symbols as
                ' arguments 0, 1 and 2, in that order.
                Return String.Format(Resources.UnitSymbol_ThermalTransmittance, Me.PowerUnit.UnitSymbol, Me.AreaUnit.UnitSymbol, Me.TemperatureUnit.UnitSymbol)
            End Get
        End Property

#End Region

    End Class
End Namespace
