' Describes a power unit by a power unit name. It maps the name to a symbol and bases equality,
' hashing and the integer name value on it.
Namespace Units
<DebuggerDisplay("Power: {UnitSymbol}")>
Public NotInheritable Class PowerUnit
    Inherits SimpleUnit

    Private ReadOnly _unitName As PowerUnitName

#Region "Constructors"

    Public Sub New(unitName As PowerUnitName)
        MyBase.New(UnitType.Power)
        _unitName = unitName
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property UnitName As PowerUnitName
        Get
            Return _unitName
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' The type is constant for power units, so the hash follows UnitName only, matching
    ''' EqualsInternal.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitName
    End Function

    ''' <summary>
    ''' Equal only when the other unit is a PowerUnit holding the same name.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is PowerUnit Then Return False
        Dim otherCasted = DirectCast(other, PowerUnit)

        Return UnitName = otherCasted.UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            ' Watt, KiloWatt and MegaWatt are matched. Every other value, whatever it is, yields
            ' "GW".
            Select Case UnitName
                Case PowerUnitName.Watt
                    Return "W"
                Case PowerUnitName.KiloWatt
                    Return "kW"
                Case PowerUnitName.MegaWatt
                    Return "MW"
                Case Else
                    Return "GW"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Gives SimpleUnit's friend code the name as its underlying integer.
    ''' </summary>
    Friend Overrides ReadOnly Property UnitNameValue As Integer
        Get
            Return CInt(_unitName)
        End Get
    End Property

#End Region

End Class
End Namespace
