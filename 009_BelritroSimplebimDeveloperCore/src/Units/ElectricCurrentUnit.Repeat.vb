Namespace Units
  ''' <summary>
  ''' Shows the symbol, such as mA, in the debugger's value column.
  ''' </summary>
  <DebuggerDisplay("Electric Current: {UnitSymbol}")>
  Public NotInheritable Class ElectricCurrentUnit
    Inherits SimpleUnit

    Public ReadOnly Property UnitName As ElectricCurrentUnitName

    ''' <summary>
    ''' Get the hashcode for this Unit
    ''' </summary>
    ''' <returns>The hashcode as integer</returns>
    ''' <remarks>The hashcode is unique for this type of unit and its values</remarks>
    Protected Overrides Function GetHashCodeInternal() As Integer
      Return CInt(UnitType) Xor CInt(UnitName)
    End Function

    ''' <summary>
    ''' Compare this object to a provided one by Unit Type and internal values
    ''' </summary>
    ''' <param name="other">the other object</param>
    ''' <returns>True if the object and the values are the same</returns>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
      ' Checked before the cast so another unit type returns False instead of throwing
      ' InvalidCastException.
      If Not TypeOf other Is ElectricCurrentUnit Then
        Return False
      End If
      Return UnitName = DirectCast(other, ElectricCurrentUnit).UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
      Get
        ' Any name other than Ampere or MilliAmpere yields the placeholder "x".
        Select Case UnitName
          Case ElectricCurrentUnitName.Ampere
            Return "A"
          Case ElectricCurrentUnitName.MilliAmpere
            Return "mA"
          Case Else
            Return "x"
        End Select
      End Get
    End Property

    ''' <summary>
    ''' The enum is widened to Integer; the value equals the member's underlying number.
    ''' </summary>
    Friend Overrides ReadOnly Property UnitNameValue As Integer
      Get
        Return UnitName
      End Get
    End Property

  End Class
End Namespace
