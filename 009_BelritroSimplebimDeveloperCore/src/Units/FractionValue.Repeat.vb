Namespace Units
  ''' <summary>
  ''' A Fraction Value is a representation of a decimal rounded fractional value Inch or Ounce. For example
  ''' 0,08*2/4 -lbs
  ''' 0,02*3/16 - Inch
  ''' 4,1-Ft - can also be represented only as decimal but you could get a Fraction and dezimal 4*16/16-Ft
  ''' </summary>
  Public Structure FractionValue

    Private _commonDivisor As Integer

    Public Sub New(value As Double, denominator As Integer)
      OriginalValue = value
      Me.Denominator = denominator
      ' Floor keeps the fraction non-negative: -1.25 in quarters is Whole -2 plus 3/4.
      Whole = CInt(Math.Floor(value))
      ' CInt rounds to nearest, ties to even, so 0.97 of sixteen gives 16, not 15.
      Numerator = CInt((value - Whole) * denominator)
      ' A numerator equal to the denominator carries: 3.97 in sixteenths becomes 4 0/16.
      If Numerator = Me.Denominator Then
        Whole += 1
        Numerator = 0
      End If
      ' Markers -1 and 1 mean no reduction; the irreducible getters divide only by values above 1.
      If Numerator = 0 Then
        _commonDivisor = -1
      ElseIf Numerator = 1 Then
        _commonDivisor = 1
      Else
        ' 3.375 in sixteenths gives 6/16, gcd 2, reduced to 3/8.
        _commonDivisor = gcd(Me.Denominator, Numerator)
      End If
    End Sub

    Private Function gcd(e As Integer, o As Integer) As Integer
      If o = 0 Then
        Return e
      End If
      Return gcd(o, CInt(e Mod o))
    End Function

    ''' <summary>
    ''' the Rounded Dezimal Value like 1
    ''' </summary>
    Public ReadOnly Property Whole As Integer

    Public ReadOnly Property Numerator As Integer

    Public ReadOnly Property Denominator As Integer

    Public ReadOnly Property IrreducibleNumerator As Integer
      Get
        If _commonDivisor > 1 Then
          Return CInt(Numerator / _commonDivisor)
        Else
          Return Numerator
        End If
      End Get
    End Property

    Public ReadOnly Property IrreducibleDenominator As Integer
      Get
        If _commonDivisor > 1 Then
          Return CInt(Denominator / _commonDivisor)
        Else
          Return Denominator
        End If
      End Get
    End Property

    ''' <summary>
    ''' The "Fake" Value with full accuracy but also an accuracy error
    ''' </summary>
    Public ReadOnly Property RoundedValue As Double
      Get
        Return Whole + (Numerator / Denominator)
      End Get
    End Property

    ''' <summary>
    ''' the Original Value which should deliver the same result after return after a
    ''' round trip unit transformation-correct rounding-round trip transformation-same unit
    ''' </summary>
    Public ReadOnly Property OriginalValue As Double

    ''' <summary>
    ''' 3.97 in sixteenths rounds to 4, so this gives 0.03.
    ''' </summary>
    Public ReadOnly Property InaccuracyAbs As Double
      Get
        Return Math.Abs(RoundedValue - OriginalValue)
      End Get
    End Property

  End Structure
End Namespace
