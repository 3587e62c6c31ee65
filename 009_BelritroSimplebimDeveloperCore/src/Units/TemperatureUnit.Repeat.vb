' Describes a temperature unit by a temperature unit name. It maps the name to a symbol that may
' include a degree sign, and bases equality, hashing and the integer name value on that name.
Namespace Units
<DebuggerDisplay("Temperature: {UnitSymbol}")>
Public NotInheritable Class TemperatureUnit
    Inherits SimpleUnit

    Private ReadOnly _unitName As TemperatureUnitName

#Region "Constructors"

    Public Sub New(unitName As TemperatureUnitName)
        MyBase.New(UnitType.Temperature)
        _unitName = unitName
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property UnitName As TemperatureUnitName
        Get
            Return _unitName
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' The type is fixed for temperature units, so the hash follows UnitName alone, consistent with
    ''' EqualsInternal.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitName
    End Function

    ''' <summary>
    ''' Equal only when the other unit is a TemperatureUnit holding the same name.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is TemperatureUnit Then Return False
        Dim otherCasted = DirectCast(other, TemperatureUnit)

        Return UnitName = otherCasted.UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            ' Kelvin has no degree sign, while the Celcius and Farenheit members do. Any other
            ' value returns "N/A".
            Select Case UnitName
                Case TemperatureUnitName.Kelvin
                    Return "K"
                Case TemperatureUnitName.Celcius
                    Return "°C"
                Case TemperatureUnitName.Farenheit
                    Return "°F"
                Case Else
                    Return "N/A"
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
