' Describes a mass unit by a mass unit name. It turns the name into a symbol, exposes it as an
' integer to friend code through SimpleUnit, and bases equality and hashing on it.
Namespace Units
<DebuggerDisplay("Mass: {UnitSymbol}")>
Public NotInheritable Class MassUnit
    Inherits SimpleUnit

    ''' <summary>
    ''' Set once in the constructor and used as the only input to the symbol, hash, equality and
    ''' UnitNameValue.
    ''' </summary>
    Private ReadOnly _unitName As MassUnitName

#Region "Constructors"

    Public Sub New(unitName As MassUnitName)
        MyBase.New(UnitType.Mass)
        _unitName = unitName
    End Sub

#End Region

#Region "Prpoerties"
    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            ' Gram, kilogram, metric ton, dry ounce and pound have symbols. Any other value gives
            ' "N/A".
            Select Case UnitName
                Case MassUnitName.Gram
                    Return "g"
                Case MassUnitName.Kilogram
                    Return "kg"
                Case MassUnitName.MetricTon
                    Return "t"
                Case MassUnitName.DryOunce
                    Return "oz"
                Case MassUnitName.Pound
                    Return "lb"
                Case Else
                    Return "N/A"
            End Select
        End Get
    End Property

    Public ReadOnly Property UnitName As MassUnitName
        Get
            Return _unitName
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' The type is the same for all mass units, so the hash varies with UnitName alone, in line
    ''' with EqualsInternal.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitName
    End Function

    ''' <summary>
    ''' Equal only when the other unit is a MassUnit holding the same name.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is MassUnit Then Return False
        Dim otherCasted = DirectCast(other, MassUnit)

        Return UnitName = otherCasted.UnitName
    End Function

    ''' <summary>
    ''' Satisfies SimpleUnit's integer view of the name by returning the enum's underlying value.
    ''' </summary>
    Friend Overrides ReadOnly Property UnitNameValue As Integer
        Get
            Return CInt(_unitName)
        End Get
    End Property

#End Region

End Class
End Namespace
