' Describes a frequency unit by pairing UnitType.Frequency with a FrequencyUnitName, and supplies
' the hooks the base class calls for hashing, equality, ordering, symbol lookup and debugger text.
' Two instances with the same name are equal and hash alike, because the hash mixes only the fixed
' unit type with the name.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.DebugInfo
Imports Belritro.Simplebim.Developer.GUI
Imports Belritro.Simplebim.Developer.Localization

Namespace Units

    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class FrequencyUnit
		Inherits SimpleUnit

		Private ReadOnly m_unitName As FrequencyUnitName

		Public Sub New()
			Me.New(FrequencyUnitName.Unknown)
		End Sub

		Public Sub New(unitName As FrequencyUnitName)
			MyBase.New(UnitType.Frequency)
			Me.m_unitName = unitName
		End Sub

		Public ReadOnly Property UnitName As FrequencyUnitName
			Get
				Return m_unitName
			End Get
		End Property
	
		Protected Overrides Function GetHashCodeInternal() As Integer
			Return CInt(UnitType) Xor CInt(UnitName)
		End Function


		Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
			If TypeOf other Is FrequencyUnit Then
				Return UnitName = CType(other, FrequencyUnit).UnitName
			End If
			Return False
		End Function


		''' <summary>
		''' The cast is not type-checked, so callers must pass only a FrequencyUnit; any other type
		''' makes CType throw InvalidCastException. Order follows the enum's underlying values.
		''' </summary>
		Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
			Return UnitName.CompareTo(CType(other, FrequencyUnit).UnitName)
		End Function

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				Select Case UnitName
					Case FrequencyUnitName.Hertz
						Return UnitDebugNames.HERTZ_SYMBOL
					Case FrequencyUnitName.MegaHertz
						Return UnitDebugNames.MEGAHERTZ_SYMBOL
					Case FrequencyUnitName.GigaHertz
						Return UnitDebugNames.GIGAHERTZ_SYMBOL
					Case FrequencyUnitName.KiloHertz
						Return UnitDebugNames.KILOHERTZ_SYMBOL
				End Select
				' Unknown and any name not listed above fall through to the shared unknown-unit
				' symbol.
				Return UnknownLengthUnitSymbol
			End Get
		End Property

		Friend Overrides Function UnitNameId() As Integer
				Return CInt(m_unitName)
		End Function

		Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
			Get
				Return UnitName = FrequencyUnitName.Unknown
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)>
		Public Overrides ReadOnly Property DebuggerDisplayValue As String
			Get
				' Exceptions are caught and their message is shown instead, so a failing name or
				' symbol lookup does not break the debugger view. The text is unit type, then the
				' bracketed name, then the symbol.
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
