Namespace Units
  ''' <summary>
  ''' The Rounding Value for Decimal like :
  ''' 0,1
  ''' 1,23
  ''' etc.
  ''' </summary>
  Public NotInheritable Class DecimalRounding
    Inherits RoundingBase

    ''' <summary>
    ''' The number of Decimals which should be used for this Rounding
    ''' 1 = Show 0,1
    ''' 2 = Show 0,01
    ''' Min Value is 0<br/>
    ''' Max Value is 15
    ''' </summary>
    Public Property Decimals As Integer
      Get
        Return _decimals
      End Get
      Set(value As Integer)
        ' Out-of-range input is clamped, not rejected: 20 is stored as 15, -3 as 0.
        If value < 0 Then
          value = 0
        End If
        If value > 15 Then
          value = 15
        End If
        _decimals = value
      End Set
    End Property

    ''' <summary>
    ''' Backing store; only the Decimals setter writes it, so it stays within 0 to 15.
    ''' </summary>
    Private Property _decimals As Integer

    Public Overrides ReadOnly Property RoundingType As RoundingType
      Get
        Return RoundingType.Decimal
      End Get
    End Property

  End Class
End Namespace
