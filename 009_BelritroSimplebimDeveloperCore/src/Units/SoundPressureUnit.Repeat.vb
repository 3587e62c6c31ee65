' Describes a sound pressure unit by a sound pressure unit name. It maps the name to a symbol, and
' equality, hashing and the integer name value are all derived from that name.
Namespace Units
<DebuggerDisplay("Sound Pressure: {UnitSymbol}")>
Public NotInheritable Class SoundPressureUnit
    Inherits SimpleUnit

    Private ReadOnly _unitName As SoundPressureUnitName

#Region "Constructors"

    Public Sub New(unitName As SoundPressureUnitName)
        MyBase.New(UnitType.SoundPressure)
        _unitName = unitName
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property UnitName As SoundPressureUnitName
        Get
            Return _unitName
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' The type is fixed for this class, so the hash varies only with UnitName, as EqualsInternal
    ''' does.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitName
    End Function

    ''' <summary>
    ''' Equal only when the other unit is a SoundPressureUnit holding the same name.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is SoundPressureUnit Then Return False
        Dim otherCasted = DirectCast(other, SoundPressureUnit)

        Return UnitName = otherCasted.UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            ' Pascal gives "Pa", the same symbol PressureUnit uses. Every other value yields "dB".
            Select Case UnitName
                Case SoundPressureUnitName.Pascal
                    Return "Pa"
                Case Else
                    Return "dB"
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
