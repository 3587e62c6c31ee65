' Describes a linear velocity unit as a length unit over a time unit, both fixed at construction.
' Equality, hashing, ordering and the symbol all come from those two parts. Equality needs both
' parts to be equal. Ordering compares lengths first and uses time only on a tie. The symbol fills
' a resource format with the two part symbols.
Namespace Units

	<System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
	Public NotInheritable Class LinearVelocityUnit 'Sebességegység metreInSecond
		Inherits CompoundUnit

		Private ReadOnly mLength As LengthUnit

		Public Sub New()
			' Falls back to the default length and time units.
			Me.New(New LengthUnit(), New TimeUnit())
		End Sub

		Public Sub New(lengthUnit As LengthUnit, timeUnit As TimeUnit)
			MyBase.New(UnitType.LinearVelocity)
			Me.mLength = lengthUnit
			Me.mTimeUnit = timeUnit
		End Sub
		Private ReadOnly mTimeUnit As TimeUnit


		''' <summary>
		''' Hosszúság
		''' </summary>
		Public ReadOnly Property LengthUnit As LengthUnit
			Get
				Return mLength
			End Get
		End Property


		''' <summary>
		''' Idő
		''' </summary>
		Public ReadOnly Property TimeUnit As TimeUnit
			Get
				Return mTimeUnit
			End Get
		End Property


		Protected Overrides Function GetHashCodeInternal() As Integer

			' Combines the unit type with each part's hash using XOR, so units that match on both
			' parts hash alike, provided each part's hash agrees with its own Equals.
			Return CInt(Me.UnitType) Xor CType(Me.LengthUnit, UnitDefinitionBase).GetHashCode() Xor CType(Me.TimeUnit, UnitDefinitionBase).GetHashCode()

		End Function

		Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean

			If TypeOf other Is LinearVelocityUnit Then
				Return Me.LengthUnit.Equals(DirectCast(other, LinearVelocityUnit).LengthUnit) AndAlso
					   Me.TimeUnit.Equals(DirectCast(other, LinearVelocityUnit).TimeUnit)
			Else
				Return False
			End If

		End Function

		''' <summary>
		''' Expects other to be a LinearVelocityUnit, because DirectCast throws otherwise; for
		''' example, equal length units leave the result to the time comparison.
		''' </summary>
		Protected Overrides Function CompareToInternal(ByVal other As UnitDefinitionBase) As Integer

			Dim result As Integer = 0

			If Me.LengthUnit.CompareTo(DirectCast(other, LinearVelocityUnit).LengthUnit) <> 0 Then

				result = Me.LengthUnit.CompareTo(DirectCast(other, LinearVelocityUnit).LengthUnit)

			Else

				result = Me.TimeUnit.CompareTo(DirectCast(other, LinearVelocityUnit).TimeUnit)

			End If

			Return result

		End Function

		Public Overrides ReadOnly Property UnitSymbol As String
			Get
				' The length symbol goes in as the first format argument and the time symbol as
				' the second.
				Return String.Format(My.Resources.CompoundUnit_LinearVelocityUnit, Me.LengthUnit.UnitSymbol, Me.TimeUnit.UnitSymbol)
			End Get
		End Property

		Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
			Get
				' The velocity name counts as unknown as soon as either part's name is unknown.
				Return Me.LengthUnit.IsUnitNameUnknown OrElse Me.TimeUnit.IsUnitNameUnknown
			End Get
		End Property

		<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
		Public Overrides ReadOnly Property DebuggerDisplayValue As String
			Get
				' A failure while building the text is shown as its exception message instead of
				' breaking the debugger view.
				Try
					Return Me.UnitType.ToString() & My.Resources.UnitDefinitionBase_UnitTypeAndSymbolSeparator & Me.UnitSymbol
				Catch ex As Exception
					Return ex.Message
				End Try
			End Get
		End Property

	End Class

End Namespace
