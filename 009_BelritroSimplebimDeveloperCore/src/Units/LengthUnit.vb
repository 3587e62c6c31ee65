' Describes a length unit as a DimensionalUnit fixed to UnitType.Length, where the name picks one
' of six symbols. It adds the hashing, equality, ordering and debugger-text hooks the base class
' calls. The parameterless constructor gives an Unknown length, which shows the unknown-unit
' symbol.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.DebugInfo
Imports Belritro.Simplebim.Developer.GUI
Imports Belritro.Simplebim.Developer.Localization

Namespace Units

    <DebuggerDisplay("{DebuggerDisplayValue}")>
	Public NotInheritable Class LengthUnit
		Inherits DimensionalUnit

		Public Sub New()
			MyBase.New(UnitType.Length, DimensionalUnitName.Unknown)
		End Sub


		Public Sub New(unitName As DimensionalUnitName)
			MyBase.New(UnitType.Length, unitName)
		End Sub

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				Dim result As String = Nothing
				Select Case UnitName
					Case DimensionalUnitName.Foot
						result = UnitDebugNames.FOOT_SYMBOL
					Case DimensionalUnitName.Inch
						result = UnitDebugNames.INCH_SYMBOL
					Case DimensionalUnitName.Yard
						result = UnitDebugNames.YARD_SYMBOL
					Case DimensionalUnitName.Metre
						result = UnitDebugNames.METRE_SYMBOL
					Case DimensionalUnitName.Millimetre
						result = UnitDebugNames.MILLIMETRE_SYMBOL
					Case DimensionalUnitName.Centimetre
						result = UnitDebugNames.CENTIMETRE_SYMBOL
					' Unknown and any name not listed above map to the unknown-unit symbol.
					Case Else
						result = UnknownLengthUnitSymbol
				End Select
				Return result
				
			End Get
		End Property

		Protected Overrides Function GetHashCodeInternal() As Integer
  			Return CInt(UnitType) Xor CInt(UnitName)
		End Function
		
		''' <summary>
		''' Only another LengthUnit with the same name counts as equal. A unit of another class with
		''' the same name does not, which matches the hash that also mixes in UnitType.
		''' </summary>
		Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
			If TypeOf other Is LengthUnit Then
				Return Me.UnitName = CType(other, LengthUnit).UnitName
			End If
			Return False
		End Function

		''' <summary>
		''' Other must be a LengthUnit, or CType throws. Order follows DimensionalUnitName's
		''' underlying values.
		''' </summary>
		Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
			Return UnitName.CompareTo(CType(other, LengthUnit).UnitName)
		End Function

		<EditorBrowsable(EditorBrowsableState.Never)>
		Public Overrides ReadOnly Property DebuggerDisplayValue As String
			Get
				Try
					Return String.Concat({
											  UnitType.ToString(),
											 UnitDebugNames.DEBUGNAME_BRACKET_OPEN,
											 UnitName.ToString(),
											 UnitDebugNames.DEBUGNAME_BRACKET_CLOSE,
											 UnitSymbol
										 })
				Catch exc As Exception
					Return exc.Message
				End Try
			End Get
		End Property
	End Class

End Namespace
