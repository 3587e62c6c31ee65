Namespace Units
    ''' <summary>
    ''' Class for dual number rounding like 10m 3/4 ft.
    ''' </summary>
    Public Class FractionDualRounding
        Inherits RoundingBase

#Region " Properties "

        ''' <summary>
        ''' Major denominator.
        ''' Major denominator is what 10.75ft is 10'-9" (3/4in). In this case, 12 should serve as Major denominator.
        ''' </summary>
        Public Property DenominatorMajor As Integer

        ''' <summary>
        ''' Minor denominator.
        ''' Minor denominator is what 10.75ft is 10'-9" (3/4in). In this case, 4 should serve as Minor denominator.
        ''' </summary>
        Public Property DenominatorMinor As Integer

        ''' <summary>
        ''' Major sign.
        ''' </summary>
        Public Property SignMajor As String

        ''' <summary>
        ''' Minor sign.
        ''' </summary>
        Public Property SignMinor As String

        Public Sub New(denominatorMajor As Integer, denominatorMinor As Integer, signMajor As String, signMinor As String)
            Me.DenominatorMajor = denominatorMajor
            Me.DenominatorMinor = denominatorMinor
            Me.SignMajor = signMajor
            Me.SignMinor = signMinor
        End Sub

#End Region

#Region " RoundingType "

        ''' <summary>
        ''' Gets the type of the rounding.
        ''' </summary>
        ''' <value>The type of the rounding.</value>
        Public Overrides ReadOnly Property RoundingType As Units.RoundingType
            Get
                ' FractionRounding also reports Fraction, so RoundingType alone does not tell the
                ' dual form from the single one.
                Return Units.RoundingType.Fraction
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Splits a value into whole major units plus a remainder in subunits, held as a fraction with
    ''' the minor denominator. Example: 10.75 with 12 and 4 gives Whole 10 and SecondaryValue built
    ''' from 9 with denominator 4, that is 10'-9".
    ''' </summary>
    Public Structure FractionDualValue

#Region " Fields "

        Private ReadOnly _denominatorMajor As Integer
        Private _denominatorMinor As Integer

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of the <see cref="FractionDualValue" /> class.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <param name="denominatorMajor">The denominator major.</param>
        ''' <param name="denominatorMinor">The denominator minor.</param>
        Public Sub New(value As Double, denominatorMajor As Integer, denominatorMinor As Integer)
            Dim secondaryPart As Double

            Me.OriginalValue = value
            _denominatorMajor = denominatorMajor
            _denominatorMinor = denominatorMinor

            ' Math.Floor rounds toward negative infinity, so the remainder is always in [0, 1).
            ' For example, -2.25 gives Whole -3 and a remainder of 0.75. Values outside the
            ' Integer range make CType throw OverflowException.
            Me.Whole = CType(Math.Floor(value), Integer)

            ' The remainder is scaled to subunits and lies in [0, denominatorMajor). With 12 this
            ' means 0 to just under 12 inches.
            secondaryPart = (value - Me.Whole) * (denominatorMajor)

            Me.SecondaryValue = New FractionValue(secondaryPart, denominatorMinor)

            ' A remainder whose whole part equals denominatorMajor is a full major unit. It is
            ' carried into Whole so that 9'-12" shows as 10'-0".
            If Me.SecondaryValue.Whole = _denominatorMajor Then
                Me.Whole += 1
                Me.SecondaryValue = New FractionValue(0.0, denominatorMinor)
            End If

        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Original unrounded value.
        ''' </summary>
        ''' <value>The original value.</value>
        Public ReadOnly Property OriginalValue As Double

        ''' <summary>
        ''' Primary whole part of the number - main (f.e. feet value).
        ''' </summary>
        ''' <value>The whole Major value of the number.</value>
        Public ReadOnly Property Whole As Integer

        ''' <summary>
        ''' Fraction that remains.
        ''' </summary>
        ''' <value>The value of the fraction.</value>
        Public ReadOnly Property SecondaryValue As FractionValue

#End Region

    End Structure
End Namespace
