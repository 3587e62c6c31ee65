' Describes a length unit by its dimensional unit name. It maps that name to a short symbol, and
' equality and hashing both depend only on the name.
Namespace Units
<DebuggerDisplay("Length: {UnitSymbol}")>
Public NotInheritable Class LengthUnit
    Inherits DimensionalUnit

#Region "Constructors"

    Public Sub New(unitName As DimensionalUnitName)
        MyBase.New(UnitType.Length, unitName)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Millimetre through yard get their own symbols. Any other name value, including one not
    ''' listed here, falls through to "km".
    ''' </summary>
    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            Select Case UnitName
                Case DimensionalUnitName.Millimetre
                    Return "mm"
                Case DimensionalUnitName.Centimetre
                    Return "cm"
                Case DimensionalUnitName.Metre
                    Return "m"
                Case DimensionalUnitName.Inch
                    Return "in"
                Case DimensionalUnitName.Foot
                    Return "ft"
                Case DimensionalUnitName.Yard
                    Return "yd"
                Case Else
                    Return "km"
            End Select
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' UnitType is the same for every length unit, so the hash changes only with UnitName, which
    ''' matches what EqualsInternal compares.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitName
    End Function

    ''' <summary>
    ''' The unit type is not compared, because the constructor fixes it for the whole class.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is LengthUnit Then Return False
        Dim otherCasted = DirectCast(other, LengthUnit)

        Return UnitName = otherCasted.UnitName
    End Function

#End Region

End Class
End Namespace
