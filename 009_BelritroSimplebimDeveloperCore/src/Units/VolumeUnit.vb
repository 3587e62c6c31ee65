' Supplies the display symbol for a volume unit, plus the equality and hash rules the base unit
' type relies on. The unit type is fixed when the unit is built, so both rules depend only on the
' unit name.
Namespace Units
  <DebuggerDisplay("Volume: {UnitSymbol}")>
  Public NotInheritable Class VolumeUnit : Inherits DimensionalUnit

#Region "Construction"

    ''' <summary>
    ''' Always passes the volume unit type, so two instances can differ only by the name given here.
    ''' </summary>
    Public Sub New(unitName As DimensionalUnitName)
      MyBase.New(UnitType.Volume, unitName)
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property UnitSymbol As String
      Get

        ' Each named length unit maps to its own stored symbol; any other name falls through to
        ' one shared fallback symbol.
        Select Case Me.UnitName

          Case DimensionalUnitName.Millimetre
            Return Strings.c(4658)
          Case DimensionalUnitName.Centimetre
            Return Strings.c(4668)
          Case DimensionalUnitName.Metre
            Return Strings.c(4678)
          Case DimensionalUnitName.Inch
            Return Strings.c(4686)
          Case DimensionalUnitName.Foot
            Return Strings.c(4700)
          Case DimensionalUnitName.Yard
            Return Strings.c(4714)
          Case Else
            Return Strings.c(4728)

        End Select

      End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Combines the fixed type with the name, so two volume units with the same name always hash
    ''' alike, as EqualsInternal requires.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
      Return CType(Me.UnitType, Integer) Xor CType(Me.UnitName, Integer)
    End Function

    Protected Overrides Function EqualsInternal([other] As UnitDefinitionBase) As Boolean
      If TypeOf other IsNot VolumeUnit Then Return False
      ' The type check above makes the cast safe; the unit type needs no comparison because every
      ' VolumeUnit has the same one.
      Return Me.UnitName = CType([other], VolumeUnit).UnitName
    End Function

#End Region

  End Class
End Namespace
