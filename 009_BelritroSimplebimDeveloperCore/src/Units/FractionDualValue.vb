Namespace Units
  ''' <summary>
  ''' A Dual Fraction Value is e.g. 
  ''' <list type="bullet">
  ''' <item>3' 2/16"</item>
  ''' <item>1' 5/8"</item>
  ''' <item>2 Liter</item>
  ''' <item>3</item>
  ''' </list>
  ''' 
  ''' Note that a Dual Fraction value does not necessarily have a fraction e.g. 0*0/16
  ''' </summary>
  Public Structure FractionDualValue

    ''' <summary>
    ''' The structure declares no constructor; a default instance has OriginalValue 0, Whole 0 and a
    ''' SecondaryValue whose Denominator is 0.
    ''' </summary>
    Private _denominatorMajor As Integer
    Private _denominatorMinor As Integer

    ''' <summary>
    ''' the Original Value like 3.75
    ''' </summary>
    Public ReadOnly Property OriginalValue As Double

    ''' <summary>
    ''' Feet for Imperial Units and e.g. Liter for Metric Units - NOT Microliter
    ''' But for example
    ''' 3.75 Liter = 3 Liter
    ''' </summary>
    Public ReadOnly Property Whole As Integer

    ''' <summary>
    ''' 2/16ths, In Imperial Units \16" is the smallest
    ''' </summary>
    Public ReadOnly Property SecondaryValue As FractionValue

  End Structure

End Namespace
