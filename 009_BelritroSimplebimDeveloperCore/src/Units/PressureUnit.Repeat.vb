' Describes a pressure unit by a pressure unit name. It maps the name to a symbol, and equality,
' hashing and the integer name value all come from that one field.
Namespace Units
<DebuggerDisplay("Pressure: {UnitSymbol}")>
Public NotInheritable Class PressureUnit
    Inherits SimpleUnit

    Private ReadOnly _unitName As PressureUnitName

#Region "Constructors"

    Public Sub New(unitName As PressureUnitName)
        MyBase.New(UnitType.Pressure)
        _unitName = unitName
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property UnitName As PressureUnitName
        Get
            Return _unitName
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' The type is the same for all pressure units, so two units that EqualsInternal treats as
    ''' equal always share a hash.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitName
    End Function

    ''' <summary>
    ''' Equal only when the other unit is a PressureUnit holding the same name.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is PressureUnit Then Return False
        Dim otherCasted = DirectCast(other, PressureUnit)

        Return UnitName = otherCasted.UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            ' Only Pascal and KiloPascal have symbols. Any other name returns "N/A".
            Select Case UnitName
                Case PressureUnitName.Pascal
                    Return "Pa"
                Case PressureUnitName.KiloPascal
                    Return "kPa"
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
