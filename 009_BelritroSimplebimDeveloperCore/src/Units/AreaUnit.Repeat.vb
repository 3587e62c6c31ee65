' Area unit built on a linear unit name, rendering squared symbols and comparing by that name.
Namespace Units
	<System.Diagnostics.DebuggerDisplay("Area: {UnitSymbol}")>
	Public NotInheritable Class AreaUnit
		Inherits DimensionalUnit

		Public Sub New(ByVal unitName As DimensionalUnitName)
			MyBase.New(Units.UnitType.Area, unitName)
		End Sub

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				Select Case UnitName
					Case DimensionalUnitName.Millimetre : Return "mm2"
					Case DimensionalUnitName.Centimetre : Return "cm2"
					Case DimensionalUnitName.Metre : Return "m2"
					' Inch and foot reuse the inch and foot marks with a 2 suffix.
					Case DimensionalUnitName.Inch : Return """2"
					Case DimensionalUnitName.Foot : Return "'2"
					Case DimensionalUnitName.Yard : Return "yd2"
					Case Else : Return "unknown"
				End Select
			End Get
		End Property

		Protected Overrides Function GetHashCodeInternal() As Integer
			' Combines the area type with the unit name, so an area in metres and another unit
			' type in metres usually hash differently.
			Return MyBase.UnitType Xor UnitName
		End Function

		Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
			' Rejects every other unit class, so an area never equals a length or volume that
			' shares its UnitName.
			If (TypeOf (other) IsNot AreaUnit) Then
				Return False
			End If

			Return UnitName = CType(other, AreaUnit).UnitName
		End Function
	End Class
End Namespace
