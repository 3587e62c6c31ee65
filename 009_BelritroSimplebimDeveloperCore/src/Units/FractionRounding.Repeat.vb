Namespace Units
  ''' <summary>
  ''' Values like 1/2-Inc with metric values like Meters Sign is always :
  ''' Plural. Fraction value is from 0 inclusive until and exclusive 0.5
  ''' Values like 3 1/2-Inc with metric values like Meters: Plural 3 Meters 1/2" --> fraction is from Meter exkl. dezimal to 0,x-Meters exclusive 0,5-Meter
  ''' Values like 0 3/4-Inc with imperial values like 1/2-Inch: Singular --> fraction is only 3/4". But not smaller as Singular
  ''' Values like 2 32/32 - Ft with imperial units like Yards: Could be Sign Singular since the value is smaller as 1-Foot!!!
  ''' Values 0 2/4-Ft
  ''' For Metric Units fraction = zero. Also the case if the Zero would read HEXA, Decimals, Fraction is not used
  ''' 
  ''' Values like 3'2.251" should result in 3'2 1/4". There may be a user option which cause 3'2 16/16"
  ''' </summary>
  Public NotInheritable Class FractionRounding
    Inherits RoundingBase

    ''' <summary>
    ''' 16 or 32 or 8 or 2 ...
    ''' </summary>
    Public Property Denominator As Integer

    ''' <summary>
    ''' Text shown after the fraction, such as the inch mark in 1/2".
    ''' </summary>
    Public Property Sign As String

    Public Overrides ReadOnly Property RoundingType As RoundingType
      Get
        ' FractionDualRounding returns the same value; only the concrete type tells the two apart.
        Return RoundingType.Fraction
      End Get
    End Property

  End Class
End Namespace
