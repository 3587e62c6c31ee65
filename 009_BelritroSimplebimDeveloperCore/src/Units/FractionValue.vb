' Snaps a Double to a whole part plus a count of 1/denominator steps, and keeps the greatest
' common divisor so the fraction can also be read in lowest terms. All the work happens in the
' constructor. The properties only read the stored fields, and RoundedValue and InaccuracyAbs
' report how far the snapping moved the value.
Namespace Units

Public Structure FractionValue
	
	Private ReadOnly m_value As Double
	Private ReadOnly m_whole As Integer
	Private ReadOnly m_numerator As Integer
	Private ReadOnly m_denominator As Integer
    Private ReadOnly m_gcd As Integer

    Public Sub New(value As Double, denominator As Integer)
        
        m_value = value
        m_denominator = denominator

        m_whole = CInt(Math.Floor(m_value))
        ' CInt rounds to nearest, with ties to even, rather than truncating. For 2.99 over 8, 0.99
        ' * 8 = 7.92 becomes 8, and the next block carries that into the whole part to give 3 and
        ' 0/8. Math.Floor keeps the fraction non-negative, so -1.25 gives -2 and 6/8.
        m_numerator = CInt((m_value - m_whole) * m_denominator)

        If m_numerator = m_denominator Then
            m_whole += 1
            m_numerator = 0
        End If

        ' A numerator of 0 stores -1 and a numerator of 1 stores 1, and the Irreducible properties
        ' read both as already reduced. Otherwise Euclid's algorithm runs: 2.75 over 8 gives 6/8,
        ' gcd 2, and so 3/4.
        If m_numerator = 0 Then
            m_gcd = -1
        ElseIf m_numerator = 1 Then
            m_gcd = 1
        Else
            m_gcd = GCD(m_denominator, m_numerator)
        End If
    End Sub

    Private Function GCD(ByVal Num1 As Integer, ByVal Num2 As Integer) As Integer
		If Num2 = 0 Then
			Return Num1
		Else
			Return GCD(Num2, Num1 Mod Num2)
		End If
	End Function

	Public ReadOnly Property Whole As Integer
		Get
			Return m_whole
		End Get
	End Property

	Public ReadOnly Property Numerator As Integer
		Get
			Return m_numerator
		End Get
    End Property

    Public ReadOnly Property Denominator As Integer
	Get
			Return m_denominator
		End Get
	End Property

	Public ReadOnly Property IrreducibleNumerator As Integer
		Get
			Dim result As Integer
			If m_gcd <= 1 Then
				result = Numerator
			Else
				result = CInt(Numerator / m_gcd)
			End If
			Return result
		End Get
	End Property


	Public ReadOnly Property IrreducibleDenominator As Integer
		Get
			Dim result As Integer = 0
			If m_gcd <= 1 Then
				result = Denominator
			Else
				result = CInt(Denominator / m_gcd)
			End If
			Return result
		End Get
	End Property

	Public ReadOnly Property RoundedValue As Double
		Get
			Return m_whole + m_numerator / m_denominator
		End Get
	End Property


    Public ReadOnly Property OriginalValue As Double
        Get
            Return m_value
        End Get
    End Property

    Public ReadOnly Property InaccuracyAbs As Double
        Get
            Return Math.Abs(RoundedValue - OriginalValue)
        End Get
    End Property
End Structure
End Namespace
