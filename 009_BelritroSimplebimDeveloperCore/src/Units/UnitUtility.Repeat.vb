' Converts, rounds, formats and parses measurement units, with all of it routed through one
' instance. The constructor builds two lookup tables that drive most of the work. The first is a
' three-level table of multiplication factors, keyed by unit type, then source unit value, then
' target unit value. The second is a per-type table of rounding rules keyed by unit value, which
' SetRounding can change later. ConvertMeasureValue and CanConvertMeasureValue use
' TryGetConversionFactor for ordinary units and fixed formulas for temperature, while
' MeasureValueString and the GetRoundedValue overloads get a rule from GetRounding before
' formatting. GetUnitDefinition turns symbol text into unit objects, and the User...Unit
' properties hold one preferred unit per quantity.
Option Strict On
Option Explicit On

Imports Belritro.simplebim.Developer.Core.Units
Imports System.Collections.ObjectModel

Namespace Units
''' <summary>
''' Sealed, and its constructor is Friend, so instances are created only inside this assembly. Each
''' instance owns its own copies of both tables, so a rule changed through SetRounding is seen only
''' through that same instance.
''' </summary>
Public NotInheritable Class UnitUtility
    ''' <summary>
    ''' factors for conversion
    ''' UnitType -> fromSystemOfUnits -> toSystemOfUnits -> factor
    ''' </summary>
    Private _conversionFactors As Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))
    ''' <summary>
    ''' Rounding rule per unit type, then per SimpleUnit.UnitNameValue. The constructor seeds it and
    ''' SetRounding overwrites or extends it, so the results of GetRounding, GetRoundedValue and
    ''' MeasureValueString depend on earlier SetRounding calls on this instance.
    ''' </summary>
    Private _unitRoundings As Dictionary(Of UnitType, Dictionary(Of Integer, RoundingBase))

    ''' <summary>
    ''' Preferred units per quantity. Each field stays Nothing until its property setter is called,
    ''' and the matching Has... property reports exactly that.
    ''' </summary>
    Private _userCountUnit As CountUnit
    Private _userLengthUnit As LengthUnit
    Private _userAreaUnit As AreaUnit
    Private _userVolumeUnit As VolumeUnit
    Private _userMassUnit As MassUnit
    Private _userAngelUnit As AngleUnit
    Private _userTemperatureUnit As TemperatureUnit
    Private _userTimeUnit As TimeUnit
    Private _userPowerUnit As PowerUnit
    Private _userPressureUnit As PressureUnit
    Private _userSoundPressureUnit As SoundPressureUnit
    Private _userForceUnit As ForceUnit
    Private _userElectricCurrentUnit As ElectricCurrentUnit
    Private _userLinearVelocityUnit As LinearVelocityUnit
    Private _userVolumetricFlowRateUnit As VolumetricFlowrateUnit
    Private _userThermalTransmittanceUnit As ThermalTransmittanceUnit

    ''' <summary>
    ''' Builds the factor table first, then seeds the default roundings one type at a time. Each
    ''' block registers its inner dictionary before filling it, which works because the outer table
    ''' holds the same reference. Force, ElectricCurrent, SoundPressure and the compound types get
    ''' no block, so GetRounding returns Nothing for them until SetRounding adds a rule.
    ''' Dictionary.Add throws on a repeated key, so each UnitNameValue can appear only once per
    ''' block.
    ''' </summary>
    Friend Sub New()
        _conversionFactors = initConversionfactors()
        _unitRoundings = New Dictionary(Of UnitType, Dictionary(Of Integer, RoundingBase))

        Dim roundings As Dictionary(Of Integer, RoundingBase)

        'count
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Count, roundings)
        roundings.Add(1, New DecimalRounding(0))
        'length
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Length, roundings)
        roundings.Add(3, New DecimalRounding(0))
        roundings.Add(2, New DecimalRounding(1))
        roundings.Add(1, New DecimalRounding(3))
        ' Length is the only type given fraction rules. For these keys MeasureValueString prints
        ' whole-and-fraction text instead of decimals, and HasDecimalRounding returns False.
        roundings.Add(4, New FractionRounding(8, FractionSign.Floor))
        ' This rule carries two denominators and two signs. MeasureValueString reads them back
        ' through DenominatorMajor, DenominatorMinor, SignMajor and SignMinor.
        roundings.Add(5, New FractionDualRounding(12, 8, FractionSign.Floor, FractionSign.Ceil))
        roundings.Add(6, New FractionRounding(576, FractionSign.Ceil))
        'area
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Area, roundings)
        roundings.Add(3, New DecimalRounding(0))
        roundings.Add(2, New DecimalRounding(0))
        roundings.Add(1, New DecimalRounding(2))
        roundings.Add(4, New DecimalRounding(2))
        roundings.Add(5, New DecimalRounding(3))
        roundings.Add(6, New DecimalRounding(3))
        'volume
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Volume, roundings)
        roundings.Add(3, New DecimalRounding(0))
        roundings.Add(2, New DecimalRounding(0))
        roundings.Add(1, New DecimalRounding(2))
        roundings.Add(4, New DecimalRounding(2))
        roundings.Add(5, New DecimalRounding(3))
        roundings.Add(6, New DecimalRounding(3))
        'mass
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Mass, roundings)
        roundings.Add(3, New DecimalRounding(0))
        roundings.Add(1, New DecimalRounding(1))
        roundings.Add(2, New DecimalRounding(3))
        'angle
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Angle, roundings)
        roundings.Add(1, New DecimalRounding(2))
        roundings.Add(2, New DecimalRounding(3))
        'temperature
        roundings = New Dictionary(Of Integer, RoundingBase)
        ' Temperature gets roundings even though the factor table has no Temperature entry.
        ' Temperature values can therefore be formatted, while their conversion goes through the
        ' formulas in ConvertMeasureValue.
        _unitRoundings.Add(UnitType.Temperature, roundings)
        roundings.Add(1, New DecimalRounding(2))
        roundings.Add(2, New DecimalRounding(2))
        roundings.Add(3, New DecimalRounding(2))
        'time
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Time, roundings)
        roundings.Add(1, New DecimalRounding(0))
        roundings.Add(2, New DecimalRounding(0))
        roundings.Add(3, New DecimalRounding(2))
        roundings.Add(4, New DecimalRounding(2))
        roundings.Add(5, New DecimalRounding(2))
        roundings.Add(6, New DecimalRounding(2))
        roundings.Add(7, New DecimalRounding(2))
        'power
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Power, roundings)
        roundings.Add(1, New DecimalRounding(0))
        roundings.Add(2, New DecimalRounding(2))
        roundings.Add(3, New DecimalRounding(2))
        'pressure
        roundings = New Dictionary(Of Integer, RoundingBase)
        _unitRoundings.Add(UnitType.Pressure, roundings)
        roundings.Add(1, New DecimalRounding(0))
        roundings.Add(2, New DecimalRounding(2))
    End Sub


    ''' <summary>
    ''' Never fails. Any pair that TryGetConversionFactor rejects yields 1, so multiplying by the
    ''' result leaves a value unchanged rather than zeroing it. Only Nothing arguments are reported
    ''' through Application.ReportError; a type mismatch, temperature, OtherUnit or compound unit
    ''' silently gets 1. Example: a length pair whose table entry is 0.1 turns 50 into 5, while a
    ''' temperature pair returns 1.
    ''' </summary>
    Public Function GetConversionFactor(fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase) As Double
        If fromUnit Is Nothing OrElse toUnit Is Nothing Then
            Application.ReportError("fromUnit and toUnit must not be null")
            Return 1 'that is the most likely we could
        End If

        Dim factor As Double

        ' factor is passed ByRef. When the final lookup misses it is set to 0, but that value is
        ' discarded because the False branch returns 1.
        If TryGetConversionFactor(fromUnit, toUnit, factor) Then
            Return factor
        Else
            Return 1 'that is the most likely we could
        End If
    End Function

    ''' <summary>
    ''' Conversion Factor to multiply with value of fromUnit to get the value of toUnit
    ''' </summary>
    ''' <param name="fromUnit"></param>
    ''' <param name="toUnit"></param>
    ''' <returns></returns>
    Public Function TryGetConversionFactor(fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase, ByRef factor As Double) As Boolean
        ' The checks run in a fixed order: Nothing, differing UnitType, equality, OtherUnit,
        ' non-SimpleUnit, Temperature, then the table lookup. Because equality comes before the
        ' type checks, equal units give factor 1 and True even for temperature or OtherUnit. On
        ' the early False returns, factor keeps whatever the caller passed in. Only the last
        ' lookup writes it, and on a miss it is set to 0, because Dictionary.TryGetValue resets
        ' its out value.
        Dim suFrom As SimpleUnit
        Dim suTo As SimpleUnit
        Dim result As Boolean
        Dim dic2 As Dictionary(Of Integer, Dictionary(Of Integer, Double)) = Nothing
        Dim dic As Dictionary(Of Integer, Double) = Nothing
        Dim fromType As UnitType

        If fromUnit Is Nothing OrElse toUnit Is Nothing Then
            Application.ReportError("fromUnit and toUnit must not be null")
            Return False
        End If

        If fromUnit.UnitType <> toUnit.UnitType Then
            Return False
        End If

        ' With Option Strict On and reference operands, = is the operator defined for these unit
        ' types. Equality therefore follows that operator, not reference identity.
        If fromUnit = toUnit Then
            factor = 1
            Return True
        End If

        If TypeOf fromUnit Is OtherUnit Then
            Return False
        End If

        ' result is never assigned, so every unit that is not a SimpleUnit ends here with False.
        ' The compound Select only returns early for two of those cases.
        If Not TypeOf fromUnit Is SimpleUnit Then
            If TypeOf fromUnit Is CompoundUnit Then
                Select Case fromUnit.UnitType
                    Case UnitType.VolumetricFlowrate
                        Return False
                    Case UnitType.ThermalTransmittance
                        Return False
                End Select
            End If

            Return result
        End If

        fromType = fromUnit.UnitType

        If fromType = UnitType.Temperature Then
            'Tempetaure uses own logic, so just enforce the generic method
            Return False
        End If

        If Not _conversionFactors.TryGetValue(fromUnit.UnitType, dic2) Then
            Return False
        End If

        suFrom = DirectCast(fromUnit, SimpleUnit)
        If Not dic2.TryGetValue(suFrom.UnitNameValue, dic) Then
            Return False
        End If

        suTo = DirectCast(toUnit, SimpleUnit)
        ' Example: a Length pair with UnitNameValue 1 and 4 finds row 1, entry 4 =
        ' 39.3700787401575, so 2 in the source unit becomes about 78.74 in the target.
        Return dic.TryGetValue(suTo.UnitNameValue, factor)
    End Function

    ''' <summary>
    ''' Reports whether ConvertMeasureValue does real work for this pair. Any two TemperatureUnits
    ''' of the same type pass, because ConvertMeasureValue converts them by formula even though
    ''' TryGetConversionFactor refuses them.
    ''' </summary>
    Public Function CanConvertMeasureValue(fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase) As Boolean
        If fromUnit Is Nothing OrElse toUnit Is Nothing Then
            Application.ReportError("fromUnit and toUnit must not be null")
            Return False
        End If

        If fromUnit.UnitType <> toUnit.UnitType Then
            Return False
        End If

        If TypeOf fromUnit Is TemperatureUnit Then
            'enforce special logic for temperature
            Return True
        End If


        ' The literal 1 goes to the ByRef factor through a temporary. The factor found is thrown
        ' away and only the Boolean is used.
        Return TryGetConversionFactor(fromUnit, toUnit, 1)
    End Function

    ''' <summary>
    ''' Finds the rounding rule for a unit. An OtherUnit carries its own rule on the object. A
    ''' SimpleUnit is looked up by type and UnitNameValue in _unitRoundings. Every other unit,
    ''' compound units included, gets Nothing, which callers treat as no rounding;
    ''' MeasureValueString, for example, then prints the raw value.
    ''' </summary>
    Public Function GetRounding(unit As UnitDefinitionBase) As RoundingBase
        Dim rounding As RoundingBase = Nothing
        Dim roundings As Dictionary(Of Integer, RoundingBase) = Nothing

        If unit Is Nothing Then
            Return Nothing
        End If

        ' OtherUnit is tested before SimpleUnit. Its rule lives on the instance, which is also
        ' where SetRounding writes it.
        If TypeOf unit Is OtherUnit Then
            Return DirectCast(unit, OtherUnit).Rounding
        End If

        If Not TypeOf unit Is SimpleUnit Then
            Return Nothing
        End If

        If Not _unitRoundings.TryGetValue(unit.UnitType, roundings) Then
            'no rounding defined for this unit
            Return Nothing
        End If

        If Not roundings.TryGetValue(DirectCast(unit, SimpleUnit).UnitNameValue, rounding) Then
            'no rounding defined for this unit
            Return Nothing
        End If

        Return rounding
    End Function

    ''' <summary>
    ''' True only for a DecimalRounding. Fraction rules and units without any rule give False.
    ''' </summary>
    Public Function HasDecimalRounding(unit As UnitDefinitionBase) As Boolean
        Dim otherRound As RoundingBase = GetRounding(unit)

        If otherRound Is Nothing Then
            Return False
        Else
            Return TypeOf otherRound Is DecimalRounding
        End If
    End Function

    ''' <summary>
    ''' return true if this combination of unit and rounding is valid and supported
    ''' </summary>
    ''' <param name="unit"></param>
    ''' <param name="rounding"></param>
    ''' <returns></returns>
    Public Function SetRounding(unit As UnitDefinitionBase, rounding As RoundingBase) As Boolean
        ' Stores a rule for a unit and returns whether it was stored. The type's inner dictionary
        ' is created first, even if the unit then turns out not to be a SimpleUnit, so a compound
        ' unit leaves an empty dictionary behind and returns False. Item assignment adds a missing
        ' key or replaces an existing one, so constructor defaults can be overridden. Passing
        ' Nothing as the rounding stores Nothing, and GetRounding then returns it as no rounding.
        Dim roundings As Dictionary(Of Integer, RoundingBase) = Nothing

        If Not _unitRoundings.ContainsKey(unit.UnitType) Then
            _unitRoundings.Add(unit.UnitType, New Dictionary(Of Integer, RoundingBase))
        End If

        roundings = _unitRoundings.Item(unit.UnitType)

        ' The rule for an OtherUnit goes onto the object itself, where GetRounding reads it back.
        ' The table dictionary fetched above stays unused for it.
        If TypeOf unit Is OtherUnit Then
            'special handling
            Dim unitOther As OtherUnit = DirectCast(unit, OtherUnit)
            unitOther.Rounding = rounding

            Return True
        End If

        If Not TypeOf unit Is SimpleUnit Then
            Return False
        End If

        roundings.Item(DirectCast(unit, SimpleUnit).UnitNameValue) = rounding

        Return True
    End Function

    ''' <summary>
    ''' rounds a value for items which defined a decimal rounding
    ''' for use in number formats
    ''' otherwise return value unchanged
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="rounding"></param>
    ''' <returns></returns>
    Public Function GetRoundedValue(value As Double, rounding As DecimalRounding) As Double
        ' Same rounding that MeasureValueString uses, but the number of places actually used is
        ' discarded.
        Dim effectiveSignificance As Integer
        Return CalculateRoundedValue(value, rounding, effectiveSignificance)
    End Function

    ''' <summary>
    ''' Rounds to rounding.Decimals places. If that turns a nonzero value into 0, it adds one place
    ''' at a time, up to 15, until the result is nonzero, so small values do not show as zero.
    ''' effectiveSignificance returns the places used. Example: 0.0004 with Decimals 2 rounds to 0
    ''' at 2 and at 3 places and to 0.0004 at 4, so it returns 0.0004 with effectiveSignificance 4.
    ''' Math.Round's default to-even midpoint rule applies, so 0.125 at 2 places gives 0.12.
    ''' </summary>
    Private Function CalculateRoundedValue(value As Double, rounding As DecimalRounding, ByRef effectiveSignificance As Integer) As Double
        Dim result As Double
        Dim roundingPrecision As Integer

        If value = 0 Then
            'no loop needed since 0 is 0 in any base
            effectiveSignificance = rounding.Decimals

            Return 0
        End If

        roundingPrecision = rounding.Decimals

        ' A value that still rounds to 0 at 15 places leaves the loop and returns 0, with
        ' effectiveSignificance 15.
        Do While roundingPrecision <= 15
            effectiveSignificance = roundingPrecision
            result = Math.Round(value, effectiveSignificance)
            If result <> 0 Then
                Return result
            End If

            roundingPrecision += 1
        Loop

        Return result
    End Function

    ''' <summary>
    ''' rounds the given value for being used in numbers formats
    ''' returns the value unchanged if no decimal rounding is defined for this unit
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="unit"></param>
    ''' <returns></returns>
    Public Function GetRoundedValue(value As Double, unit As UnitDefinitionBase) As Double
        ' Returns value untouched when the unit has no rule or a fraction rule. The check uses
        ' RoundingType rather than TypeOf, so the cast below depends on DecimalRounding reporting
        ' RoundingType.Decimal.
        Dim rounding As RoundingBase

        rounding = GetRounding(unit)

        If rounding Is Nothing OrElse rounding.RoundingType <> RoundingType.Decimal Then
            'no rounding defined for this unit
            Return value
        End If

        Return GetRoundedValue(value, DirectCast(rounding, DecimalRounding))
    End Function

    ''' <summary>
    ''' Scales by powers of 1000 and rounds to three decimals. 1,500,000 gives 1.5 MB, 1,234,567,890
    ''' gives 1.235 GB, and 999 gives 999 bytes. Negative counts fall through to the bytes text.
    ''' Double.ToString uses the current culture, so the decimal separator follows it.
    ''' </summary>
    Public Function BytesAsString(bytes As Long) As String
        Dim decValue As Double

        ' 1000 * 1000 * 1000 is an Integer constant that still fits in Integer. The comparison
        ' widens it to Long, and / always yields a Double in VB.
        If bytes >= 1000 * 1000 * 1000 Then
            decValue = Math.Round(bytes / (1000 * 1000 * 1000), 3)
            Return decValue.ToString & " GB"
        ElseIf bytes >= 1000 * 1000 Then
            decValue = Math.Round(bytes / (1000 * 1000), 3)
            Return decValue.ToString & " MB"
        ElseIf bytes >= 1000 Then
            decValue = Math.Round(bytes / (1000), 3)
            Return decValue.ToString & " kB"
        End If

        Return bytes.ToString & " bytes"
    End Function

    ''' <summary>
    ''' converts a measureValue 'value' in unit 'fromUnit' 
    ''' to unit 'toUnit'
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="fromUnit"></param>
    ''' <param name="toUnit"></param>
    ''' <returns></returns>
    Public Function ConvertMeasureValue(value As Double, fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase) As Double
        ' Returns the input unchanged whenever it cannot convert: Nothing arguments (reported),
        ' differing types, OtherUnit and every non-SimpleUnit. Temperature gets offset formulas
        ' because its conversions are not a pure factor. Everything else is multiplied by
        ' GetConversionFactor, whose fallback of 1 again leaves the value as it is.
        Dim fac As Double

        If fromUnit Is Nothing OrElse toUnit Is Nothing Then
            Application.ReportError("fromUnit and toUnit must not be null")
            Return value
        End If

        If fromUnit.UnitType <> toUnit.UnitType Then
            Return value
        End If

        If TypeOf fromUnit Is OtherUnit Then
            Return value
        End If

        If Not TypeOf fromUnit Is SimpleUnit Then
            If TypeOf fromUnit Is CompoundUnit Then
                Return value
            End If
            Return value
        End If

        ' Reached only for TemperatureUnits that are also SimpleUnits, since every other unit
        ' returned above. toUnit is cast because it shares its UnitType with fromUnit.
        If TypeOf fromUnit Is TemperatureUnit Then
            Dim fromT As TemperatureUnit = DirectCast(fromUnit, TemperatureUnit)
            Dim toT As TemperatureUnit = DirectCast(toUnit, TemperatureUnit)
            'enforce special logic for temperature
            If fromT.UnitName = toT.UnitName Then
                Return value
            End If

            ' Examples: 25 Celcius to Kelvin gives 298.15; 100 Celcius to Farenheit gives 212; 212
            ' Farenheit to Celcius gives 100; 0 Kelvin to Farenheit gives -459.67. A source name
            ' outside these three, or an unmatched target, returns value unchanged.
            Select Case fromT.UnitName
                Case TemperatureUnitName.Celcius
                    Select Case toT.UnitName
                        Case TemperatureUnitName.Kelvin
                            Return value + 273.15
                        Case TemperatureUnitName.Farenheit
                            Return value * 9 / 5 + 32
                    End Select
                Case TemperatureUnitName.Farenheit
                    Select Case toT.UnitName
                        Case TemperatureUnitName.Kelvin
                            ' In VB, / is always floating division, so 5 / 9 is about 0.5556 and
                            ' is not truncated to 0.
                            Return (value - 32) * (5 / 9) + 273.15
                        Case TemperatureUnitName.Celcius
                            Return (value - 32) * (5 / 9)
                    End Select
                Case TemperatureUnitName.Kelvin
                    Select Case toT.UnitName
                        Case TemperatureUnitName.Celcius
                            Return value - 273.15
                        Case TemperatureUnitName.Farenheit
                            Return (value - 273.15) * 9 / 5 + 32
                    End Select
                Case Else
                    Return value
            End Select
            Return value
        Else
            ' Temperature never reaches this branch. That matters because TryGetConversionFactor
            ' rejects temperature, and the factor would fall back to 1.
            fac = GetConversionFactor(fromUnit, toUnit)

            Return value * fac
        End If
    End Function

    ''' <summary>
    ''' Formats a value with its unit according to GetRounding. A decimal rule prints a fixed number
    ''' of places plus the symbol. A fraction rule prints whole and fraction parts from
    ''' FractionValue or FractionDualValue. Anything else prints Double.ToString with the symbol
    ''' appended and no space, and a Nothing unit prints the value alone. effectiveSignifance starts
    ''' at -1 but is overwritten by CalculateRoundedValue before it is used.
    ''' </summary>
    Public Function MeasureValueString(value As Double, unit As UnitDefinitionBase) As String
        Dim effectiveSignifance As Integer = -1

        Dim valueRounded As Double
        Dim roundingFormatString As String
        Dim rounding As RoundingBase
        Dim istValue As FractionValue
        Dim dualValue As FractionDualValue
        Dim dualRounding As FractionDualRounding
        Dim fraRounding As FractionRounding

        If unit Is Nothing Then
            Return value.ToString & ""
        End If

        rounding = GetRounding(unit)

        If rounding IsNot Nothing Then
            If TypeOf rounding Is DecimalRounding Then
                ' The format string gets as many zeros as CalculateRoundedValue actually used, so
                ' 0.0004 with Decimals 2 prints four places. The symbol goes into a quoted literal
                ' after a space. For 12.3 at one place with a symbol such as m, the pattern 0.0
                ' "m" gives 12.3 m.
                valueRounded = CalculateRoundedValue(value, DirectCast(rounding, DecimalRounding), effectiveSignifance)
                'dont use calculated value for rounding cause of simple formats
                roundingFormatString = String.Format("0.{0} ""{1}""", New String("0"c, effectiveSignifance), unit.UnitSymbol)

                Return valueRounded.ToString(roundingFormatString).TrimStart()
            ElseIf TypeOf rounding Is FractionRounding Then
                fraRounding = DirectCast(rounding, FractionRounding)
                ' FractionValue splits the value into Whole and a Numerator over the rule's
                ' Denominator. The branches pick a layout from which of these two are zero and
                ' print the reduced fraction through IrreducibleNumerator and
                ' IrreducibleDenominator. A doubled quote inside these strings is one literal
                ' quote character, placed before the Sign text.
                istValue = New FractionValue(value, fraRounding.Denominator)

                If istValue.Whole = 0 And istValue.Numerator = 0 Then
                    Return String.Format("{0}""{1}", istValue.Whole, fraRounding.Sign)
                ElseIf istValue.Whole = 0 Then
                    Return String.Format("{0}/{1} ""{2}", istValue.IrreducibleNumerator, istValue.IrreducibleDenominator, fraRounding.Sign)
                ElseIf istValue.Numerator <> 0 Then
                    Return String.Format("{0}'{1}/{2} ""{3}", istValue.Whole, istValue.IrreducibleNumerator, istValue.IrreducibleDenominator, fraRounding.Sign)
                Else
                    Return String.Format("{0} ""{1}", istValue.Whole, fraRounding.Sign)
                End If
            ElseIf TypeOf rounding Is FractionDualRounding Then
                dualRounding = DirectCast(rounding, FractionDualRounding)
                ' The three layouts below depend only on SecondaryValue's whole part and
                ' numerator. A secondary whole of 0 with a nonzero numerator prints as 0-n/d after
                ' the major part.
                dualValue = New FractionDualValue(value, dualRounding.DenominatorMajor, dualRounding.DenominatorMinor)

                ' When SecondaryValue.Whole and the secondary Numerator are both 0 only the major
                ' part is printed. Example: Whole 5 with a secondary part of 3 and 1/2
                ' gives 5, SignMajor, a space, 3-1/2 and SignMinor.
                If dualValue.SecondaryValue.Whole = 0 And dualValue.SecondaryValue.Numerator = 0 Then
                    Return String.Format("{0}{1}", dualValue.Whole, dualRounding.SignMajor)
                ElseIf dualValue.SecondaryValue.Numerator <> 0 Then
                    Return String.Format("{0}{1} {2}-{3}/{4}{5}", dualValue.Whole, dualRounding.SignMajor, dualValue.SecondaryValue.Whole, dualValue.SecondaryValue.IrreducibleNumerator, dualValue.SecondaryValue.IrreducibleDenominator, dualRounding.SignMinor)
                Else
                    Return String.Format("{0}{1} {2}{3}", dualValue.Whole, dualRounding.SignMajor, dualValue.SecondaryValue.Whole, dualRounding.SignMinor)
                End If
            End If
        End If

        ' Reached when the rule is Nothing or of a type not handled above. No space is placed
        ' between number and symbol here, unlike the decimal layout.
        Return value.ToString & unit.UnitSymbol
    End Function

    ''' <summary>
    ''' Includes the unit symbol by default.
    ''' </summary>
    Public Function MeasureValueFormatString(unit As UnitDefinitionBase) As String
        Return MeasureValueFormatString(unit, True)
    End Function

    ''' <summary>
    ''' Builds a number format pattern, not a formatted value. With a DecimalRounding of 2 and the
    ''' symbol included, it returns 0.00 followed by a space and the symbol. With 0 decimals, no
    ''' rule or a fraction rule, it returns only the suffix, with no digit placeholders. Unlike
    ''' MeasureValueString, the number of places does not grow for small values.
    ''' </summary>
    Public Function MeasureValueFormatString(unit As UnitDefinitionBase, withUnitSymbol As Boolean) As String
        Dim sufix As String

        Dim rounding As RoundingBase = GetRounding(unit)
        Dim drounding As DecimalRounding

        If withUnitSymbol Then
            sufix = unit.UnitSymbol
        Else
            sufix = String.Empty
        End If

        If rounding IsNot Nothing Then
            If TypeOf rounding Is DecimalRounding Then
                drounding = DirectCast(rounding, DecimalRounding)
                If drounding.Decimals <> 0 Then
                    Return String.Format("0.{0} {1}", New String("0"c, drounding.Decimals), sufix)
                End If

                Return String.Format("{0}", sufix)
            End If
        End If

        Return String.Format("{0}", sufix)
    End Function


    ''' <summary>
    ''' Wraps GetUnitDefinition. value is written only on success and otherwise keeps what the
    ''' caller passed in.
    ''' </summary>
    Public Function TryGetUnitDefinition(symbol As String, ByRef value As UnitDefinitionBase) As Boolean
        Dim definition As UnitDefinitionBase

        definition = GetUnitDefinition(symbol)

        If definition Is Nothing Then
            Return False
        Else
            value = definition
            Return True
        End If
    End Function

    ''' <summary>
    ''' Parses a symbol in two stages. First the trimmed text is matched, ignoring case, against the
    ''' UnitSymbol of each known simple unit. If nothing matches, the text is split as a compound
    ''' symbol. Each call returns a new unit object, and null or empty input gives Nothing.
    ''' </summary>
    Public Function GetUnitDefinition(symbol As String) As UnitDefinitionBase
        Dim symbol1 As String
        Dim uSimple1, uSimple2, uSimple3 As UnitDefinitionBase
        Dim symbols As String()
        Dim firstSymbol, secondSymbol As String
        Dim secondSymbols As String()

        If String.IsNullOrEmpty(symbol) Then
            Return Nothing
        End If

        symbol1 = symbol.Trim().ToLower()

        ' Each Case builds a throwaway unit just to read its symbol. Select Case takes the first
        ' matching Case, so if two units share a symbol once lower-cased, the one listed earlier
        ' wins. Lower-casing both sides means input differing only in letter case or surrounding
        ' spaces resolves to the same unit.
        Select Case symbol1
            Case (New CountUnit(CountUnitName.Piece)).UnitSymbol.ToLower()
                Return New CountUnit(CountUnitName.Piece)

            Case (New LengthUnit(DimensionalUnitName.Metre)).UnitSymbol.ToLower()
                Return New LengthUnit(DimensionalUnitName.Metre)
            Case (New LengthUnit(DimensionalUnitName.Centimetre)).UnitSymbol.ToLower()
                Return New LengthUnit(DimensionalUnitName.Centimetre)
            Case (New LengthUnit(DimensionalUnitName.Millimetre)).UnitSymbol.ToLower()
                Return New LengthUnit(DimensionalUnitName.Millimetre)
            Case (New LengthUnit(DimensionalUnitName.Inch)).UnitSymbol.ToLower()
                Return New LengthUnit(DimensionalUnitName.Inch)
            Case (New LengthUnit(DimensionalUnitName.Foot)).UnitSymbol.ToLower()
                Return New LengthUnit(DimensionalUnitName.Foot)
            Case (New LengthUnit(DimensionalUnitName.Yard)).UnitSymbol.ToLower()
                Return New LengthUnit(DimensionalUnitName.Yard)

            Case (New AreaUnit(DimensionalUnitName.Metre)).UnitSymbol.ToLower()
                Return New AreaUnit(DimensionalUnitName.Metre)
            Case (New AreaUnit(DimensionalUnitName.Centimetre)).UnitSymbol.ToLower()
                Return New AreaUnit(DimensionalUnitName.Centimetre)
            Case (New AreaUnit(DimensionalUnitName.Millimetre)).UnitSymbol.ToLower()
                Return New AreaUnit(DimensionalUnitName.Millimetre)
            Case (New AreaUnit(DimensionalUnitName.Inch)).UnitSymbol.ToLower()
                Return New AreaUnit(DimensionalUnitName.Inch)
            Case (New AreaUnit(DimensionalUnitName.Foot)).UnitSymbol.ToLower()
                Return New AreaUnit(DimensionalUnitName.Foot)
            Case (New AreaUnit(DimensionalUnitName.Yard)).UnitSymbol.ToLower()
                Return New AreaUnit(DimensionalUnitName.Yard)

            Case (New VolumeUnit(DimensionalUnitName.Metre)).UnitSymbol.ToLower()
                Return New VolumeUnit(DimensionalUnitName.Metre)
            Case (New VolumeUnit(DimensionalUnitName.Centimetre)).UnitSymbol.ToLower()
                Return New VolumeUnit(DimensionalUnitName.Centimetre)
            Case (New VolumeUnit(DimensionalUnitName.Millimetre)).UnitSymbol.ToLower()
                Return New VolumeUnit(DimensionalUnitName.Millimetre)
            Case (New VolumeUnit(DimensionalUnitName.Inch)).UnitSymbol.ToLower()
                Return New VolumeUnit(DimensionalUnitName.Inch)
            Case (New VolumeUnit(DimensionalUnitName.Foot)).UnitSymbol.ToLower()
                Return New VolumeUnit(DimensionalUnitName.Foot)
            Case (New VolumeUnit(DimensionalUnitName.Yard)).UnitSymbol.ToLower()
                Return New VolumeUnit(DimensionalUnitName.Yard)

            Case (New MassUnit(MassUnitName.Gram)).UnitSymbol.ToLower()
                Return New MassUnit(MassUnitName.Gram)
            Case (New MassUnit(MassUnitName.Kilogram)).UnitSymbol.ToLower()
                Return New MassUnit(MassUnitName.Kilogram)
            Case (New MassUnit(MassUnitName.MetricTon)).UnitSymbol.ToLower()
                Return New MassUnit(MassUnitName.MetricTon)
            Case (New MassUnit(MassUnitName.DryOunce)).UnitSymbol.ToLower()
                Return New MassUnit(MassUnitName.DryOunce)
            Case (New MassUnit(MassUnitName.Pound)).UnitSymbol.ToLower()
                Return New MassUnit(MassUnitName.Pound)

            Case (New AngleUnit(AngleUnitName.Degree)).UnitSymbol.ToLower()
                Return New AngleUnit(AngleUnitName.Degree)
            Case (New AngleUnit(AngleUnitName.Radian)).UnitSymbol.ToLower()
                Return New AngleUnit(AngleUnitName.Radian)

            Case (New TemperatureUnit(TemperatureUnitName.Kelvin)).UnitSymbol.ToLower()
                Return New TemperatureUnit(TemperatureUnitName.Kelvin)
            Case (New TemperatureUnit(TemperatureUnitName.Celcius)).UnitSymbol.ToLower()
                Return New TemperatureUnit(TemperatureUnitName.Celcius)
            Case (New TemperatureUnit(TemperatureUnitName.Farenheit)).UnitSymbol.ToLower()
                Return New TemperatureUnit(TemperatureUnitName.Farenheit)

            Case (New TimeUnit(TimeUnitName.Second)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Second)
            Case (New TimeUnit(TimeUnitName.Minute)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Minute)
            Case (New TimeUnit(TimeUnitName.Hour)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Hour)
            Case (New TimeUnit(TimeUnitName.Day)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Day)
            Case (New TimeUnit(TimeUnitName.Week)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Week)
            Case (New TimeUnit(TimeUnitName.Month)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Month)
            Case (New TimeUnit(TimeUnitName.Year)).UnitSymbol.ToLower()
                Return New TimeUnit(TimeUnitName.Year)

            Case (New PowerUnit(PowerUnitName.Watt)).UnitSymbol.ToLower()
                Return New PowerUnit(PowerUnitName.Watt)
            Case (New PowerUnit(PowerUnitName.KiloWatt)).UnitSymbol.ToLower()
                Return New PowerUnit(PowerUnitName.KiloWatt)
            Case (New PowerUnit(PowerUnitName.MegaWatt)).UnitSymbol.ToLower()
                Return New PowerUnit(PowerUnitName.MegaWatt)

            Case (New PressureUnit(PressureUnitName.Pascal)).UnitSymbol.ToLower()
                Return New PressureUnit(PressureUnitName.Pascal)
            Case (New PressureUnit(PressureUnitName.KiloPascal)).UnitSymbol.ToLower()
                Return New PressureUnit(PressureUnitName.KiloPascal)

            Case (New ForceUnit(ForceUnitName.Newton)).UnitSymbol.ToLower()
                Return New ForceUnit(ForceUnitName.Newton)
            Case (New ForceUnit(ForceUnitName.KiloNewton)).UnitSymbol.ToLower()
                Return New ForceUnit(ForceUnitName.KiloNewton)

            Case (New ElectricCurrentUnit(ElectricCurrentUnitName.Ampere)).UnitSymbol.ToLower()
                Return New ElectricCurrentUnit(ElectricCurrentUnitName.Ampere)
            Case (New ElectricCurrentUnit(ElectricCurrentUnitName.MilliAmpere)).UnitSymbol.ToLower()
                Return New ElectricCurrentUnit(ElectricCurrentUnitName.MilliAmpere)
        End Select

        'check if the symbol indicates a compound unit
        symbols = symbol.Split("/"c)
        ' Exactly one slash is accepted; text with no slash or with two slashes gives Nothing. The
        ' split uses the original text, but each part is trimmed here and then trimmed and
        ' lower-cased again by the recursive calls.
        If symbols.Length <> 2 Then
            Return Nothing
        End If

        firstSymbol = symbols(0).Trim()
        secondSymbol = symbols(1).Trim()

        ' The left part is resolved by recursion, so it must itself be a simple symbol. A part
        ' containing another slash would already have failed the length test above.
        uSimple1 = GetUnitDefinition(firstSymbol)
        If uSimple1 Is Nothing Then
            Return Nothing
        End If

        ' The right part is split on single spaces. One piece means a per-time unit; two pieces
        ' mean power over area and temperature. Two spaces in a row create an empty piece and a
        ' count of three, which matches no Case and gives Nothing.
        secondSymbols = secondSymbol.Split(" "c)

        Select Case secondSymbols.Length
            Case 1
                uSimple2 = GetUnitDefinition(secondSymbols(0))
                If uSimple2 Is Nothing Then
                    Return Nothing
                End If

                ' If the left part resolves to a VolumeUnit and the right to a TimeUnit, the
                ' result is a VolumetricFlowrateUnit built from both. A LengthUnit on the left
                ' gives a LinearVelocityUnit instead. Any other pairing falls through to Nothing.
                If TypeOf uSimple1 Is VolumeUnit And TypeOf uSimple2 Is TimeUnit Then
                    Return New VolumetricFlowrateUnit(DirectCast(uSimple1, VolumeUnit), DirectCast(uSimple2, TimeUnit))
                ElseIf TypeOf uSimple1 Is LengthUnit And TypeOf uSimple2 Is TimeUnit Then
                    Return New LinearVelocityUnit(DirectCast(uSimple1, LengthUnit), DirectCast(uSimple2, TimeUnit))
                End If
            Case 2
                uSimple2 = GetUnitDefinition(secondSymbols(0))
                uSimple3 = GetUnitDefinition(secondSymbols(1))

                ' Only PowerUnit over AreaUnit then TemperatureUnit, in that order, is recognised.
                ' Swapping the area and temperature pieces gives Nothing.
                If Not uSimple2 Is Nothing And Not uSimple3 Is Nothing Then
                    If TypeOf uSimple1 Is PowerUnit And TypeOf uSimple2 Is AreaUnit And TypeOf uSimple3 Is TemperatureUnit Then
                        Return New ThermalTransmittanceUnit(DirectCast(uSimple1, PowerUnit), DirectCast(uSimple2, AreaUnit), DirectCast(uSimple3, TemperatureUnit))
                    End If
                End If
        End Select

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns a fresh read-only view of the symbols offered for one unit type, mostly as fixed
    ''' text; only four of the Mass entries come from UnitSymbol. Force, ElectricCurrent,
    ''' SoundPressure and the compound types have no Case and get an empty collection. These strings
    ''' are kept separately from the symbols GetUnitDefinition matches against.
    ''' </summary>
    Public Function GetUnitTypeSymbols(type As UnitType) As ReadOnlyCollection(Of String)
        Dim listSymbols As List(Of String)

        listSymbols = New List(Of String)

        Select Case type
            Case UnitType.Count
                listSymbols.Add("Pcs")
            Case UnitType.Length
                listSymbols.Add("in")
                listSymbols.Add("m")
                listSymbols.Add("mm")
                listSymbols.Add("cm")
                listSymbols.Add("ft")
                listSymbols.Add("yd")
            Case UnitType.Area
                listSymbols.Add("m²")
                listSymbols.Add("cm²")
                listSymbols.Add("mm²")
                listSymbols.Add("ft²")
                listSymbols.Add("in²")
                listSymbols.Add("yd²")
            Case UnitType.Volume
                listSymbols.Add("m³")
                listSymbols.Add("cm³")
                listSymbols.Add("mm³")
                listSymbols.Add("in³")
                listSymbols.Add("ft³")
                listSymbols.Add("yd³")
            Case UnitType.Mass
                listSymbols.Add("kg")
                listSymbols.Add((New MassUnit(MassUnitName.MetricTon)).UnitSymbol)
                listSymbols.Add((New MassUnit(MassUnitName.Gram)).UnitSymbol)
                listSymbols.Add((New MassUnit(MassUnitName.Pound)).UnitSymbol)
                listSymbols.Add((New MassUnit(MassUnitName.DryOunce)).UnitSymbol)
            Case UnitType.Angle
                listSymbols.Add("°")
                listSymbols.Add("rad")
            Case UnitType.Temperature
                listSymbols.Add("°C")
                listSymbols.Add("K")
                listSymbols.Add("°F")
            Case UnitType.Time
                listSymbols.Add("y")
                listSymbols.Add("mo")
                listSymbols.Add("w")
                listSymbols.Add("d")
                listSymbols.Add("h")
                listSymbols.Add("m")
                listSymbols.Add("s")
            Case UnitType.Power
                listSymbols.Add("kW")
                listSymbols.Add("W")
                listSymbols.Add("mW")
            Case UnitType.Pressure
                listSymbols.Add("Pa")
                listSymbols.Add("kPa")
        End Select

        Return listSymbols.AsReadOnly
    End Function

    ''' <summary>
    ''' The getter never returns Nothing. When nothing was set, or Nothing was assigned, it returns
    ''' a new CountUnit with CountUnitName.Unknown, a different instance on each read. Use
    ''' HasUserCountUnit to tell a stored choice from this placeholder.
    ''' </summary>
    Public Property UserCountUnit As CountUnit
        Get
            If _userCountUnit Is Nothing Then
                Return New CountUnit(CountUnitName.Unknown)
            End If
            Return _userCountUnit
        End Get
        Set(value As CountUnit)
            _userCountUnit = value

        End Set
    End Property

    ''' <summary>
    ''' True only while a non-Nothing value is stored; assigning Nothing makes it False again.
    ''' </summary>
    Public ReadOnly Property HasUserCountUnit As Boolean
        Get
            Return _userCountUnit IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Same pattern as UserCountUnit, with DimensionalUnitName.Unknown as the placeholder. The
    ''' other single-unit properties below follow it with their own Unknown name.
    ''' </summary>
    Public Property UserLengthUnit As LengthUnit
        Get
            If _userLengthUnit Is Nothing Then
                Return New LengthUnit(DimensionalUnitName.Unknown)
            End If
            Return _userLengthUnit
        End Get
        Set(value As LengthUnit)
            _userLengthUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserLengthUnit As Boolean
        Get
            Return _userLengthUnit IsNot Nothing
        End Get
    End Property
    Public Property UserAreaUnit As AreaUnit
        Get
            If _userAreaUnit Is Nothing Then
                Return New AreaUnit(DimensionalUnitName.Unknown)
            End If
            Return _userAreaUnit
        End Get
        Set(value As AreaUnit)
            _userAreaUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserAreaUnit As Boolean
        Get
            Return _userAreaUnit IsNot Nothing
        End Get
    End Property
    Public Property UserVolumeUnit As VolumeUnit
        Get
            If _userVolumeUnit Is Nothing Then
                Return New VolumeUnit(DimensionalUnitName.Unknown)
            End If
            Return _userVolumeUnit
        End Get
        Set(value As VolumeUnit)
            _userVolumeUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserVolumeUnit As Boolean
        Get
            Return _userVolumeUnit IsNot Nothing
        End Get
    End Property
    Public Property UserMassUnit As MassUnit
        Get
            If _userMassUnit Is Nothing Then
                Return New MassUnit(MassUnitName.Unknown)
            End If
            Return _userMassUnit
        End Get
        Set(value As MassUnit)
            _userMassUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserMassUnit As Boolean
        Get
            Return _userMassUnit IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Backed by _userAngelUnit, whose name differs from the property's; the pair behaves like the
    ''' others.
    ''' </summary>
    Public Property UserAngleUnit As AngleUnit
        Get
            If _userAngelUnit Is Nothing Then
                Return New AngleUnit(AngleUnitName.Unknown)
            End If
            Return _userAngelUnit
        End Get
        Set(value As AngleUnit)
            _userAngelUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserAngleUnit As Boolean
        Get
            Return _userAngelUnit IsNot Nothing
        End Get
    End Property
    Public Property UserTemperatureUnit As TemperatureUnit
        Get
            If _userTemperatureUnit Is Nothing Then
                Return New TemperatureUnit(TemperatureUnitName.Unknown)
            End If
            Return _userTemperatureUnit
        End Get
        Set(value As TemperatureUnit)
            _userTemperatureUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserTemperatureUnit As Boolean
        Get
            Return _userTemperatureUnit IsNot Nothing
        End Get
    End Property
    Public Property UserTimeUnit As TimeUnit
        Get
            If _userTimeUnit Is Nothing Then
                Return New TimeUnit(TimeUnitName.Unknown)
            End If
            Return _userTimeUnit
        End Get
        Set(value As TimeUnit)
            _userTimeUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserTimeUnit As Boolean
        Get
            Return _userTimeUnit IsNot Nothing
        End Get
    End Property
    Public Property UserPowerUnit As PowerUnit
        Get
            If _userPowerUnit Is Nothing Then
                Return New PowerUnit(PowerUnitName.Unknown)
            End If
            Return _userPowerUnit
        End Get
        Set(value As PowerUnit)
            _userPowerUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserPowerUnit As Boolean
        Get
            Return _userPowerUnit IsNot Nothing
        End Get
    End Property
    Public Property UserPressureUnit As PressureUnit
        Get
            If _userPressureUnit Is Nothing Then
                Return New PressureUnit(PressureUnitName.Unknown)
            End If
            Return _userPressureUnit
        End Get
        Set(value As PressureUnit)
            _userPressureUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserPressureUnit As Boolean
        Get
            Return _userPressureUnit IsNot Nothing
        End Get
    End Property

    Public Property UserSoundPressureUnit As SoundPressureUnit
        Get
            If _userSoundPressureUnit Is Nothing Then
                Return New SoundPressureUnit(SoundPressureUnitName.Unknown)
            End If
            Return _userSoundPressureUnit
        End Get
        Set(value As SoundPressureUnit)
            _userSoundPressureUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserSoundPressureUnit As Boolean
        Get
            Return _userSoundPressureUnit IsNot Nothing
        End Get
    End Property

    Public Property UserForceUnit As ForceUnit
        Get
            If _userForceUnit Is Nothing Then
                Return New ForceUnit(ForceUnitName.Unknown)
            End If
            Return _userForceUnit
        End Get
        Set(value As ForceUnit)
            _userForceUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserForceUnit As Boolean
        Get
            Return _userForceUnit IsNot Nothing
        End Get
    End Property

    Public Property UserElectricCurrentUnit As ElectricCurrentUnit
        Get
            If _userElectricCurrentUnit Is Nothing Then
                Return New ElectricCurrentUnit(ElectricCurrentUnitName.Unknown)
            End If
            Return _userElectricCurrentUnit
        End Get
        Set(value As ElectricCurrentUnit)
            _userElectricCurrentUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserElectricCurrentUnit As Boolean
        Get
            Return _userElectricCurrentUnit IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The compound types fall back to an instance from the parameterless constructor rather than
    ''' one built from an Unknown name value. HasUserLinearVelocityUnit still tells that placeholder
    ''' from a stored unit.
    ''' </summary>
    Public Property UserLinearVelocityUnit As LinearVelocityUnit
        Get
            If _userLinearVelocityUnit Is Nothing Then
                Return New LinearVelocityUnit
            End If
            Return _userLinearVelocityUnit
        End Get
        Set(value As LinearVelocityUnit)
            _userLinearVelocityUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserLinearVelocityUnit As Boolean
        Get
            Return _userLinearVelocityUnit IsNot Nothing
        End Get
    End Property


    Public Property UserVolumetricFlowRateUnit As VolumetricFlowrateUnit
        Get
            If _userVolumetricFlowRateUnit Is Nothing Then
                Return New VolumetricFlowrateUnit
            End If
            Return _userVolumetricFlowRateUnit
        End Get
        Set(value As VolumetricFlowrateUnit)
            _userVolumetricFlowRateUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserVolumetricFlowRateUnit As Boolean
        Get
            Return _userVolumetricFlowRateUnit IsNot Nothing
        End Get
    End Property

    Public Property UserThermalTransmittanceUnit As ThermalTransmittanceUnit
        Get
            If _userThermalTransmittanceUnit Is Nothing Then
                Return New ThermalTransmittanceUnit
            End If
            Return _userThermalTransmittanceUnit
        End Get
        Set(value As ThermalTransmittanceUnit)
            _userThermalTransmittanceUnit = value

        End Set
    End Property

    Public ReadOnly Property HasUserThermalTransmittanceUnit As Boolean
        Get
            Return _userThermalTransmittanceUnit IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Builds the factor table used by TryGetConversionFactor. For each unit type there is one row
    ''' per source UnitNameValue, mapping each target UnitNameValue to the number a source value is
    ''' multiplied by. Every row maps to itself with 1, and opposite entries are reciprocal: Length
    ''' row 1 entry 4 is 39.3700787401575, row 4 entry 1 is 0.0254, and their product is 1.
    ''' Temperature is absent, and Add throws on a repeated key, so a duplicate here makes the
    ''' constructor fail.
    ''' </summary>
    Private Function initConversionfactors() As Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))
        Dim catalogs As Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))
        Dim catalogM As Dictionary(Of Integer, Dictionary(Of Integer, Double))
        Dim catalog As Dictionary(Of Integer, Double)

        'count
        catalogs = New Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalogs.Add(UnitType.Count, catalogM)

        'length
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(3, catalog)
        catalog.Add(3, 1)
        catalog.Add(2, 0.1)
        catalog.Add(1, 0.001)
        catalog.Add(4, 0.0393700787401575)
        catalog.Add(5, 0.00328083989501312)
        catalog.Add(6, 0.00109361329833771)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(3, 10)
        catalog.Add(2, 1)
        catalog.Add(1, 0.01)
        catalog.Add(4, 0.393700787401575)
        catalog.Add(5, 0.0328083989501312)
        catalog.Add(6, 0.0109361329833771)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(3, 1000)
        catalog.Add(2, 100)
        catalog.Add(1, 1)
        catalog.Add(4, 39.3700787401575)
        catalog.Add(5, 3.28083989501312)
        catalog.Add(6, 1.09361329833771)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(4, catalog)
        catalog.Add(3, 25.4)
        catalog.Add(2, 2.54)
        catalog.Add(1, 0.0254)
        catalog.Add(4, 1)
        catalog.Add(5, 0.0833333333333333)
        catalog.Add(6, 0.0277777777777778)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(5, catalog)
        catalog.Add(3, 304.8)
        catalog.Add(2, 30.48)
        catalog.Add(1, 0.3048)
        catalog.Add(4, 12)
        catalog.Add(5, 1)
        catalog.Add(6, 0.333333333333333)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(6, catalog)
        catalog.Add(3, 914.4)
        catalog.Add(2, 91.44)
        catalog.Add(1, 0.9144)
        catalog.Add(4, 36)
        catalog.Add(5, 3)
        catalog.Add(6, 1)

        catalogs.Add(UnitType.Length, catalogM)


        'area
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(3, catalog)
        catalog.Add(3, 1)
        catalog.Add(2, 0.01)
        catalog.Add(1, 0.000001)
        catalog.Add(4, 0.0015500031000062)
        catalog.Add(5, 1.07639104167097E-05)
        catalog.Add(6, 1.19599004630108E-06)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(3, 100)
        catalog.Add(2, 1)
        catalog.Add(1, 0.0001)
        catalog.Add(4, 0.15500031000062)
        catalog.Add(5, 0.00107639104167097)
        catalog.Add(6, 0.000119599004630108)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(3, 1000000)
        catalog.Add(2, 10000)
        catalog.Add(1, 1)
        catalog.Add(4, 1550.0031000062)
        catalog.Add(5, 10.7639104167097)
        catalog.Add(6, 1.19599004630108)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(4, catalog)
        catalog.Add(3, 645.16)
        catalog.Add(2, 6.4516)
        catalog.Add(1, 0.00064516)
        catalog.Add(4, 1)
        catalog.Add(5, 0.00694444444444444)
        catalog.Add(6, 0.000771604938271605)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(5, catalog)
        catalog.Add(3, 92903.04)
        catalog.Add(2, 929.0304)
        catalog.Add(1, 0.09290304)
        catalog.Add(4, 144)
        catalog.Add(5, 1)
        catalog.Add(6, 0.111111111111111)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(6, catalog)
        catalog.Add(3, 836127.36)
        catalog.Add(2, 8361.2736)
        catalog.Add(1, 0.83612736)
        catalog.Add(4, 1296)
        catalog.Add(5, 9)
        catalog.Add(6, 1)

        catalogs.Add(UnitType.Area, catalogM)


        'volume
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(3, catalog)
        catalog.Add(3, 1)
        catalog.Add(2, 0.001)
        catalog.Add(1, 0.000000001)
        catalog.Add(4, 6.10237440947323E-05)
        catalog.Add(5, 3.53146667214886E-08)
        catalog.Add(6, 1.30795061931439E-09)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(3, 1000)
        catalog.Add(2, 1)
        catalog.Add(1, 0.000001)
        catalog.Add(4, 0.0610237440947323)
        catalog.Add(5, 3.53146667214886E-05)
        catalog.Add(6, 1.30795061931439E-06)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(3, 1000000000)
        catalog.Add(2, 1000000)
        catalog.Add(1, 1)
        catalog.Add(4, 61023.7440947323)
        catalog.Add(5, 35.3146667214886)
        catalog.Add(6, 1.30795061931439)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(4, catalog)
        catalog.Add(3, 16387.064)
        catalog.Add(2, 16.387064)
        catalog.Add(1, 1.6387064E-05)
        catalog.Add(4, 1)
        catalog.Add(5, 0.000578703703703704)
        catalog.Add(6, 2.14334705075446E-05)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(5, catalog)
        catalog.Add(3, 28316846.592)
        catalog.Add(2, 28316.846592)
        catalog.Add(1, 0.028316846592)
        catalog.Add(4, 1728)
        catalog.Add(5, 1)
        catalog.Add(6, 0.037037037037037)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(6, catalog)
        catalog.Add(3, 764554857.984)
        catalog.Add(2, 764554.857984)
        catalog.Add(1, 0.764554857984)
        catalog.Add(4, 46656)
        catalog.Add(5, 27)
        catalog.Add(6, 1)

        catalogs.Add(UnitType.Volume, catalogM)


        'mass
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(3, catalog)
        catalog.Add(3, 1)
        catalog.Add(1, 0.001)
        catalog.Add(2, 0.000001)
        catalog.Add(4, 0.035273962105112)
        catalog.Add(5, 0.00220462262184878)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(3, 1000)
        catalog.Add(1, 1)
        catalog.Add(2, 0.001)
        catalog.Add(4, 35.273962105112)
        catalog.Add(5, 2.20462262184878)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(3, 1000000)
        catalog.Add(1, 1000)
        catalog.Add(2, 1)
        catalog.Add(4, 35273.962105112)
        catalog.Add(5, 2204.62262184878)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(4, catalog)
        catalog.Add(3, 28.349523)
        catalog.Add(1, 0.028349523)
        catalog.Add(2, 2.8349523E-05)
        catalog.Add(4, 1)
        catalog.Add(5, 0.0624999997244222)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(5, catalog)
        catalog.Add(3, 453.59237)
        catalog.Add(1, 0.45359237)
        catalog.Add(2, 0.00045359237)
        catalog.Add(4, 16.0000000705479)
        catalog.Add(5, 1)

        catalogs.Add(UnitType.Mass, catalogM)

        'angle
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalog.Add(2, 0.0174532925239284)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(1, 57.2957795)
        catalog.Add(2, 1)

        catalogs.Add(UnitType.Angle, catalogM)

        'time
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalog.Add(2, 0.0166666666666667)
        catalog.Add(3, 0.000277777777777778)
        catalog.Add(4, 1.15740740740741E-05)
        catalog.Add(5, 1.65343915343915E-06)
        catalog.Add(6, 3.80265175462074E-07)
        catalog.Add(7, 3.16887646218395E-08)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(1, 60)
        catalog.Add(2, 1)
        catalog.Add(3, 0.0166666666666667)
        catalog.Add(4, 0.000694444444444444)
        catalog.Add(5, 9.92063492063492E-05)
        catalog.Add(6, 2.28159105277245E-05)
        catalog.Add(7, 1.90132587731037E-06)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(3, catalog)
        catalog.Add(1, 3600)
        catalog.Add(2, 60)
        catalog.Add(3, 1)
        catalog.Add(4, 0.0416666666666667)
        catalog.Add(5, 0.00595238095238095)
        catalog.Add(6, 0.00136895463166347)
        catalog.Add(7, 0.000114079552638622)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(4, catalog)
        catalog.Add(1, 86400)
        catalog.Add(2, 1440)
        catalog.Add(3, 24)
        catalog.Add(4, 1)
        catalog.Add(5, 0.142857142857143)
        catalog.Add(6, 0.0328549111599232)
        catalog.Add(7, 0.00273790926332694)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(5, catalog)
        catalog.Add(1, 604800)
        catalog.Add(2, 10080)
        catalog.Add(3, 168)
        catalog.Add(4, 7)
        catalog.Add(5, 1)
        catalog.Add(6, 0.229984378119463)
        catalog.Add(7, 0.0191653648432885)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(6, catalog)
        catalog.Add(1, 2629743.8328)
        catalog.Add(2, 43829.06388)
        catalog.Add(3, 730.484398)
        catalog.Add(4, 30.4368499166667)
        catalog.Add(5, 4.34812141666667)
        catalog.Add(6, 1)
        catalog.Add(7, 0.0833333333333333)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(7, catalog)
        catalog.Add(1, 31556925.9936)
        catalog.Add(2, 525948.76656)
        catalog.Add(3, 8765.812776)
        catalog.Add(4, 365.242199)
        catalog.Add(5, 52.177457)
        catalog.Add(6, 12)
        catalog.Add(7, 1)

        catalogs.Add(UnitType.Time, catalogM)

        'power
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalog.Add(2, 0.001)
        catalog.Add(3, 0.000001)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(1, 1000)
        catalog.Add(2, 1)
        catalog.Add(3, 0.001)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(3, catalog)
        catalog.Add(1, 1000000)
        catalog.Add(2, 1000)
        catalog.Add(3, 1)
        catalogs.Add(UnitType.Power, catalogM)


        'current
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalog.Add(2, 1000)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(1, 0.001)
        catalog.Add(2, 1)

        catalogs.Add(UnitType.ElectricCurrent, catalogM)

        'force
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalog.Add(2, 0.001)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(1, 1000)
        catalog.Add(2, 1)

        catalogs.Add(UnitType.Force, catalogM)

        'pressure
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)
        catalog.Add(2, 0.001)

        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(2, catalog)
        catalog.Add(1, 1000)
        catalog.Add(2, 1)

        catalogs.Add(UnitType.Pressure, catalogM)

        'soundpressure
        catalogM = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        catalog = New Dictionary(Of Integer, Double)
        catalogM.Add(1, catalog)
        catalog.Add(1, 1)

        catalogs.Add(UnitType.SoundPressure, catalogM)

        Return catalogs
    End Function
End Class

End Namespace
