' Angle unit identified by an AngleUnitName, with a short symbol and equality and hashing driven
' by that name.
Namespace Units
	<System.Diagnostics.DebuggerDisplay("Angle: {UnitSymbol}")>
	Public NotInheritable Class AngleUnit
		Inherits SimpleUnit

		Private ReadOnly _unitName As AngleUnitName
		Public ReadOnly Property UnitName As AngleUnitName
			Get
				Return _unitName
			End Get
		End Property

		Protected Overrides Function GetHashCodeInternal() As Integer
			' Mixes the unit type with the name so angle units with different names tend to hash
			' apart.
			Return MyBase.UnitType Xor UnitName
		End Function

		Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
			' Equality holds only between angle units with the same name; any other unit type
			' compares unequal.
			If (TypeOf (other) IsNot AngleUnit) Then
				Return False
			End If

			Return UnitName = CType(other, AngleUnit).UnitName
		End Function

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				Select Case UnitName
					Case AngleUnitName.Degree
						Return "deg"
					Case AngleUnitName.Radian
						Return "rad"
					' Names without a symbol here fall back to "unknown".
					Case Else
						Return "unknown"
				End Select
			End Get
		End Property

		''' <summary>
		''' Exposes the name as its integer value.
		''' </summary>
		Friend Overrides ReadOnly Property UnitNameValue As Integer
			Get
				Return CInt(_unitName)
			End Get
		End Property
	End Class
End Namespace
