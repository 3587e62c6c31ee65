Namespace Units
  <DebuggerDisplay("Count: {UnitSymbol}")>
  Public NotInheritable Class CountUnit
    Inherits SimpleUnit

    Public ReadOnly Property UnitName As CountUnitName

    ''' <summary>
    ''' Get the hashcode for this Unit
    ''' </summary>
    ''' <returns>The hashcode as integer</returns>
    ''' <remarks>The hashcode is unique for this type of unit and its values</remarks>
    Protected Overrides Function GetHashCodeInternal() As Integer
      ' Combines unit kind and name, so changing only one of the two always changes the hash.
      Return CInt(UnitType) Xor CInt(UnitName)
    End Function

    ''' <summary>
    ''' Compare this object to a provided one by Unit Type and internal values
    ''' </summary>
    ''' <param name="other">the other object</param>
    ''' <returns>True if the object and the values are the same</returns>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
      ' Another unit class is never equal, even when its name has the same Integer value.
      If Not TypeOf other Is CountUnit Then
        Return False
      End If
      Return UnitName = DirectCast(other, CountUnit).UnitName
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
      Get
        ' Only Piece has its own symbol; every other name falls back to "P".
        Select Case UnitName
          Case CountUnitName.Piece
            Return "Stk"
          Case Else
            Return "P"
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
