' Represents a free-form unit that is identified by its symbol and can carry an optional rounding
' setting. Only the symbol takes part in equality, hashing and ordering.
Namespace Units

	<System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
	Public Class OtherUnit
		Inherits UnitDefinitionBase

		Private ReadOnly mUnitSymbol As String

		Public Sub New(unitSymbol As String)
			MyBase.New(UnitType.Other)
			Me.mUnitSymbol = unitSymbol
		End Sub
		''' <summary>
		''' Rounding can be changed at any time and stays Nothing until it is set.
		''' </summary>
		Private mRounding As RoundingBase

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				Return mUnitSymbol
			End Get
		End Property

		Public Property Rounding As RoundingBase
			Get
				Return mRounding
			End Get
			Set(ByVal value As RoundingBase)
				mRounding = value
			End Set
		End Property

		''' <summary>
		''' Rounding is left out of the hash, matching EqualsInternal, so changing it does not move
		''' the unit in a hashed collection.
		''' </summary>
		Protected Overrides Function GetHashCodeInternal() As Integer

			Return CInt(Me.UnitType) Xor Me.UnitSymbol.GetHashCode()

		End Function

		Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean

			If TypeOf other Is OtherUnit Then
				' Two units with the same symbol are equal even if their Rounding differs.
				Return Me.UnitSymbol = DirectCast(other, OtherUnit).UnitSymbol
			Else
				Return False
			End If

		End Function

		Protected Overrides Function CompareToInternal(ByVal other As UnitDefinitionBase) As Integer

			' Requires other to be an OtherUnit, because DirectCast throws otherwise.
			Return Me.UnitSymbol.CompareTo(DirectCast(other, OtherUnit).UnitSymbol)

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
					Return Me.UnitType.ToString() & My.Resources.UnitDefinitionBase_UnitTypeAndSymbolSeparator & Me.UnitSymbol
				Catch ex As Exception
					Return ex.Message
				End Try
			End Get
		End Property

	End Class

End Namespace
