Namespace Units
  <DebuggerDisplay("Force: {UnitSymbol}")>
  Public NotInheritable Class ForceUnit
    Inherits SimpleUnit

    Public ReadOnly Property UnitName As ForceUnitName

    ''' <summary>
    ''' Get the hashcode for this Unit
    ''' </summary>
    ''' <returns>The hashcode as integer</returns>
    ''' <remarks>The hashcode is unique for this type of unit and its values</remarks>
    Protected Overrides Function GetHashCodeInternal() As Integer
      ' Kind and name are XORed, so changing only one of them always changes the hash.
      Return CInt(UnitType) Xor CInt(UnitName)
    End Function

    ''' <summary>
    ''' Compare this object to a provided one by Unit Type and internal values
    ''' </summary>
    ''' <param name="other">the other object</param>
    ''' <returns>True if the object and the values are the same</returns>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
      ' Type test first: a ForceUnit never equals an ElectricCurrentUnit with the same Integer
      ' name.
      If Not TypeOf other Is ForceUnit Then
        Return False
      End If
      Return UnitName = DirectCast(other, ForceUnit).UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
      Get
        ' Symbols are fixed literal strings, not localized; unknown names show "x".
        Select Case UnitName
          Case ForceUnitName.Newton
            Return "N"
          Case ForceUnitName.KiloNewton
            Return "kN"
          Case Else
            Return "x"
        End Select
      End Get
    End Property

    Friend Overrides ReadOnly Property UnitNameValue As Integer
      Get
        Return UnitName
      End Get
    End Property

  End Class
End Namespace
