' Holds the number of decimal places used for decimal rounding, kept within 0 to 15, and reports
' its kind as RoundingType.Decimal.
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Units

    ''' <summary>
    ''' Decimal rounding options.
    ''' </summary>
    Public NotInheritable Class DecimalRounding
        Inherits RoundingBase

        Private m_Decimals As Integer

        Public Sub New(decimals As Integer)
            ' Assigning through the property means the clamp also applies at construction.
            Me.Decimals = decimals
        End Sub

        Public Property Decimals() As Integer
            Get
                Return m_Decimals
            End Get
            Set(value As Integer)
                ' Values out of range are clamped rather than rejected: -2 becomes 0 and 20
                ' becomes 15.
                If (value < 0) Then
                    value = 0
                ElseIf (value > 15) Then
                    value = 15
                End If
                m_Decimals = value
            End Set
        End Property

        ''' <inheritdoc />
        Public Overrides ReadOnly Property RoundingType() As RoundingType
            Get
                Return RoundingType.Decimal
            End Get
        End Property

    End Class

End Namespace
