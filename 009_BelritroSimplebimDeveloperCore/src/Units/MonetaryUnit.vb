' Represents a currency unit that is identified only by its symbol string. Equality, hashing,
' ordering and the unknown-name check all work on that one symbol.
Namespace Units

	<System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
	Public Class MonetaryUnit
		Inherits UnitDefinitionBase

		Private ReadOnly mUnitSymbol As String

		Public Sub New()
			' The default unit has an empty symbol, which IsUnitNameUnknown reports as unknown.
			Me.New(String.Empty)
		End Sub

		Public Sub New(unitSymbol As String)
			MyBase.New(UnitType.Monetary)
			Me.mUnitSymbol = unitSymbol
		End Sub

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				Return mUnitSymbol
			End Get
		End Property

		Protected Overrides Function GetHashCodeInternal() As Integer

			Return CInt(Me.UnitType) Xor Me.UnitSymbol.GetHashCode()

		End Function

		Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean

			If TypeOf other Is MonetaryUnit Then
				Return Me.UnitSymbol = DirectCast(other, MonetaryUnit).UnitSymbol
			Else
				Return False
			End If

		End Function

		''' <summary>
		''' Orders by the symbol's String.CompareTo, which compares using the current culture.
		''' Expects other to be a MonetaryUnit, because DirectCast throws otherwise.
		''' </summary>
		Protected Overrides Function CompareToInternal(ByVal other As UnitDefinitionBase) As Integer

			Return Me.mUnitSymbol.CompareTo(DirectCast(other, MonetaryUnit).mUnitSymbol)

		End Function

		Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
			Get
				Return String.IsNullOrEmpty(Me.UnitSymbol)
			End Get
		End Property

		<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
		Public Overrides ReadOnly Property DebuggerDisplayValue As String
			Get
				Try
					' A failure while building the text comes back as the exception message
					' instead of breaking the debugger view.
					Return Me.UnitType.ToString() & My.Resources.UnitDefinitionBase_UnitTypeAndSymbolSeparator & Me.UnitSymbol
				Catch ex As Exception
					Return ex.Message
				End Try
			End Get
		End Property

	End Class


End Namespace
