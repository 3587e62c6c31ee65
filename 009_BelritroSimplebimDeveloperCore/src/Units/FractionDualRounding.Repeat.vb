Namespace Units
  ''' <summary>
  ''' The Rounding for a fraction but additionally also for Imperial Units like:<br/>
  ''' 1/2"<br/>
  ''' 3'2/16"<br/>
  ''' Note: It also supports metric like normal fraction e.g. 1/2-Liters<br/>
  ''' Please not that this kind of fractions are only working in combination with
  ''' Imperial Units like Yards and Inch
  ''' </summary>
  Public Class FractionDualRounding
    Inherits RoundingBase

    ''' <summary>
    ''' 16 or 32 or 8 or 2 or higher number
    ''' </summary>
    Public Property DenominatorMajor As Integer

    ''' <summary>
    ''' Lower Denominator - e.g. 16 or 32 for 3'2 16 and 4" --> so it should be showing for
    ''' 3'2/16" including the "
    ''' </summary>
    Public Property DenominatorMinor As Integer

    ''' <summary>
    ''' Sign written after the Whole part, such as the foot mark in 3'2/16".
    ''' </summary>
    Public Property SignMajor As String

    Public Property SignMinor As String

    Public Overrides ReadOnly Property RoundingType As RoundingType
      Get
        ' Same RoundingType as FractionRounding, so callers must check the class to tell single
        ' from dual fractions.
        Return RoundingType.Fraction
      End Get
    End Property

  End Class
End Namespace
