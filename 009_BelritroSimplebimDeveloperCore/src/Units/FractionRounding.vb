Namespace Units
    ''' <summary>
    ''' Class for fraction rounding like feet-inches.
    ''' </summary>
    Public NotInheritable Class FractionRounding
        Inherits RoundingBase

#Region " Properties "

        ''' <summary>
        ''' Denominator. Denominator is what 10.75ft is 10'-9" (3/4in). In this case, 4 should serve as denominator.
        ''' </summary>
        Public Property Denominator As Integer

        ''' <summary>
        ''' Fraction sign.
        ''' </summary>
        Public Property Sign As String

        Public Sub New(denominator As Integer, sign As String)
            Me.Denominator = denominator
            Me.Sign = sign
        End Sub

#End Region

#Region " RoundingType "

        ''' <summary>
        ''' Gets the type of the rounding.
        ''' </summary>
        ''' <value>The type of the rounding.</value>
        Public Overrides ReadOnly Property RoundingType As Units.RoundingType
            Get
                ' FractionDualRounding also reports Fraction, so RoundingType alone does not tell
                ' the single form from the dual one.
                Return Units.RoundingType.Fraction
            End Get
        End Property

#End Region

    End Class


End Namespace
