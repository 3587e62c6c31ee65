' Converts, rounds, formats and parses measurement units, and holds the user's chosen unit for
' each unit type. The constructor fills two lookup tables keyed first by UnitType and then by the
' integer id of a unit name: DecimalSpaceFactors holds one multiplier for each pair of simple
' units, and Roundings holds the display rounding for each simple unit. Conversions go through
' TryGetConversionFactor, while temperatures are converted by formula in TryConvertMeasureValue.
' Display goes through GetRounding, then RoundValue or the fraction layouts in MeasureValueString.
' GetUnitDefinition turns text symbols into new unit objects, builds compound units from a/b forms
' and falls back to the alias collection.
Imports Belritro.Simplebim.Developer.Core.Collections

Namespace Units
''' <summary>
''' Unit utility class that holds roundings and current user units
''' </summary>
Public NotInheritable Class UnitUtility

    ''' <summary>
    ''' Decimal based convertion factors, from unit to target unit
    ''' </summary>
    Private ReadOnly DecimalSpaceFactors As Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))

    ''' <summary>
    ''' Rounding table for simple units by unit type
    ''' </summary>
    Private ReadOnly Roundings As Dictionary(Of UnitType, Dictionary(Of Integer, RoundingBase))

    ''' <summary>
    ''' User count unit
    ''' </summary>
    Private _userCountUnit As CountUnit

    ''' <summary>
    ''' User length unit
    ''' </summary>
    Private _userLengthUnit As LengthUnit

    ''' <summary>
    ''' User area unit
    ''' </summary>
    Private _userAreaUnit As AreaUnit

    ''' <summary>
    ''' User volume unit
    ''' </summary>
    Private _userVolumeUnit As VolumeUnit

    ''' <summary>
    ''' User mass unit
    ''' </summary>
    Private _userMassUnit As MassUnit

    ''' <summary>
    ''' User angle unit
    ''' </summary>
    Private _userAngleUnit As AngleUnit

    ''' <summary>
    ''' User temperature unit
    ''' </summary>
    Private _userTemperatureUnit As TemperatureUnit

    ''' <summary>
    ''' User time unit
    ''' </summary>
    Private _userTimeUnit As TimeUnit

    ''' <summary>
    ''' User power unit
    ''' </summary>
    Private _userPowerUnit As PowerUnit

    ''' <summary>
    ''' User pressure unit
    ''' </summary>
    Private _userPressureUnit As PressureUnit

    ''' <summary>
    ''' User sound pressure unit
    ''' </summary>
    Private _userSoundPressureUnit As SoundPressureUnit

    ''' <summary>
    ''' User force unit
    ''' </summary>
    Private _userForceUnit As ForceUnit

    ''' <summary>
    ''' User electric current unit
    ''' </summary>
    Private _userElectricCurrentUnit As ElectricCurrentUnit

    ''' <summary>
    ''' User linear velocity unit
    ''' </summary>
    Private _userLinearVelocityUnit As LinearVelocityUnit

    ''' <summary>
    ''' User volumetric flowrate unit
    ''' </summary>
    Private _userVolumetricFlowrateUnit As VolumetricFlowrateUnit

    ''' <summary>
    ''' User thermal transmittance unit
    ''' </summary>
    Private _userThermalTransmittanceUnit As ThermalTransmittanceUnit

    ''' <summary>
    ''' User monetary unit
    ''' </summary>
    Private _userMonetaryUnit As MonetaryUnit

    ''' <summary>
    ''' User electric voltage unit
    ''' </summary>
    Private _userElectricVoltageUnit As ElectricVoltageUnit

    ''' <summary>
    ''' User frequency unit
    ''' </summary>
    Private _userFrequencyUnit As FrequencyUnit

    ''' <summary>
    ''' Dictionary that can be used for observing possible unit aliases
    ''' </summary>
    Private ReadOnly UnitAliases As UnitAliasCollection

    ''' <summary>
    ''' Behind the scenes setup for unit things
    ''' </summary>
    Friend Sub New()

        ' The factor table is built first. Both it and Roundings are ReadOnly and can only be
        ' assigned in this constructor, so any later change means changing their dictionaries in
        ' place, as SetRounding does for Roundings. The user-unit fields stay Nothing until their
        ' properties are set.
        DecimalSpaceFactors = CreateConversionFactors()

        ' The alias collection starts empty. AddUnitAlias fills it, and GetUnitDefinition,
        ' TryGetUnitAlias and GetUnitTypeSymbols read it.
        UnitAliases = New UnitAliasCollection

        ' initialize rounding interaction matrix
        Roundings = New Dictionary(Of UnitType, Dictionary(Of Integer, RoundingBase))

        ' count units
        Dim r As Dictionary(Of Integer, RoundingBase) = New Dictionary(Of Integer, RoundingBase)
        ' Roundings is keyed by UnitType and then by an Integer unit-name id. Enum values such as
        ' CountUnitName.Piece widen to Integer for that key, and GetRounding looks entries up with
        ' SimpleUnit.UnitNameId(), so that id must equal the enum value used here. Pieces are
        ' shown with no decimals.
        r.Add(CountUnitName.Piece, New DecimalRounding(0))

        Roundings.Add(UnitType.Count, r)

        ' metric length units
        r = New Dictionary(Of Integer, RoundingBase)
        ' A DecimalRounding holds the decimal count that RoundValue reads as Decimals: 0 for
        ' millimetres, 1 for centimetres and 3 for metres. So 1.23456 in metres rounds to 1.235.
        r.Add(DimensionalUnitName.Millimetre, New DecimalRounding(0))
        r.Add(DimensionalUnitName.Centimetre, New DecimalRounding(1))
        r.Add(DimensionalUnitName.Metre, New DecimalRounding(3))

        ' imperial length units
        r.Add(DimensionalUnitName.Inch, New FractionRounding(8, """"))
        ' Imperial lengths get fraction roundings instead of decimals. MeasureValueString
        ' therefore shows them as whole-and-fraction text, and GetRoundedValue returns them
        ' unrounded. The literal """" is a single double-quote character used as a suffix, and the
        ' foot uses the dual form with two suffixes.
        r.Add(DimensionalUnitName.Foot, New FractionDualRounding(12, 8, "'", """"))
        ' Yards also use a single fraction rounding, with the suffix yd.
        r.Add(DimensionalUnitName.Yard, New FractionRounding(576, "yd"))

        Roundings.Add(UnitType.Length, r)

        ' area units
        r = New Dictionary(Of Integer, RoundingBase)
        ' Area reuses the linear DimensionalUnitName keys. GetUnitDefinition builds
        ' AreaUnit(Metre) for m2, so the Metre entry here is the rounding for square metres, which
        ' is two decimals.
        r.Add(DimensionalUnitName.Millimetre, New DecimalRounding(0))
        r.Add(DimensionalUnitName.Centimetre, New DecimalRounding(0))
        r.Add(DimensionalUnitName.Metre, New DecimalRounding(2))
        ' US entities
        r.Add(DimensionalUnitName.Inch, New DecimalRounding(2))
        ' Unlike imperial lengths, imperial areas are decimal rounded, so they go through
        ' RoundValue and the numeric format in MeasureValueString.
        r.Add(DimensionalUnitName.Foot, New DecimalRounding(3))
        r.Add(DimensionalUnitName.Yard, New DecimalRounding(3))
        Roundings.Add(UnitType.Area, r)

        ' volume units
        r = New Dictionary(Of Integer, RoundingBase)
        ' metric volume units
        r.Add(DimensionalUnitName.Millimetre, New DecimalRounding(0))
        r.Add(DimensionalUnitName.Centimetre, New DecimalRounding(0))
        ' Volume copies the decimals used for area under each key: 0 for millimetre and
        ' centimetre, 2 for metre and inch, and 3 for foot and yard.
        r.Add(DimensionalUnitName.Metre, New DecimalRounding(2))
        ' US volume units
        r.Add(DimensionalUnitName.Inch, New DecimalRounding(2))
        r.Add(DimensionalUnitName.Foot, New DecimalRounding(3))
        r.Add(DimensionalUnitName.Yard, New DecimalRounding(3))
        Roundings.Add(UnitType.Volume, r)

        ' mass units
        r = New Dictionary(Of Integer, RoundingBase)
        ' Only the three metric mass units get a rounding. DryOunce and Pound have no entry, so
        ' GetRounding returns Nothing for them and MeasureValueString falls back to the plain
        ' value text followed by the symbol.
        r.Add(MassUnitName.Gram, New DecimalRounding(0))
        r.Add(MassUnitName.Kilogram, New DecimalRounding(1))
        r.Add(MassUnitName.MetricTon, New DecimalRounding(3))

        Roundings.Add(UnitType.Mass, r)

        'angle
        r = New Dictionary(Of Integer, RoundingBase)
        ' Degrees are shown with two decimals and radians with three.
        r.Add(AngleUnitName.Degree, New DecimalRounding(2))
        r.Add(AngleUnitName.Radian, New DecimalRounding(3))
        Roundings.Add(UnitType.Angle, r)

        'temperature
        r = New Dictionary(Of Integer, RoundingBase)
        ' All three temperature scales get two decimals. Temperature has a rounding but no row in
        ' DecimalSpaceFactors, because its conversion is done by formula in
        ' TryConvertMeasureValue.
        r.Add(TemperatureUnitName.Celcius, New DecimalRounding(2))
        r.Add(TemperatureUnitName.Farenheit, New DecimalRounding(2))
        r.Add(TemperatureUnitName.Kelvin, New DecimalRounding(2))
        Roundings.Add(UnitType.Temperature, r)

        'time
        r = New Dictionary(Of Integer, RoundingBase)
        ' Seconds and minutes are shown whole, and every longer time unit gets two decimals.
        r.Add(TimeUnitName.Second, New DecimalRounding(0))
        r.Add(TimeUnitName.Minute, New DecimalRounding(0))
        r.Add(TimeUnitName.Hour, New DecimalRounding(2))
        r.Add(TimeUnitName.Day, New DecimalRounding(2))
        r.Add(TimeUnitName.Week, New DecimalRounding(2))
        r.Add(TimeUnitName.Month, New DecimalRounding(2))
        r.Add(TimeUnitName.Year, New DecimalRounding(2))
        Roundings.Add(UnitType.Time, r)

        'power
        r = New Dictionary(Of Integer, RoundingBase)
        ' Watts are shown whole, while kilowatts and megawatts get two decimals.
        r.Add(PowerUnitName.Watt, New DecimalRounding(0))
        r.Add(PowerUnitName.KiloWatt, New DecimalRounding(2))
        r.Add(PowerUnitName.MegaWatt, New DecimalRounding(2))
        Roundings.Add(UnitType.Power, r)

        'pressure
        r = New Dictionary(Of Integer, RoundingBase)
        ' Pressure is the last type given a rounding. Simple units of force, electric current,
        ' voltage, frequency and sound pressure have no entry, so GetRounding returns Nothing for
        ' them until SetRounding adds one.
        r.Add(PressureUnitName.Pascal, New DecimalRounding(0))
        r.Add(PressureUnitName.KiloPascal, New DecimalRounding(2))
        Roundings.Add(UnitType.Pressure, r)

    End Sub

    ''' <summary>
    ''' Used for converting between units
    ''' </summary>
    ''' <param name="fromUnit">The unit to convert from</param>
    ''' <param name="toUnit">The unit to convert to</param>
    Public Function GetConversionFactor(fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase) As Double
        ' Returns the number that turns a value in fromUnit into one in toUnit, or 1 when no
        ' factor exists, so a failed lookup leaves a multiplied value unchanged. A caller that
        ' must tell a real factor of 1 from a failure should use TryGetConversionFactor. Example:
        ' Foot to Metre gives 0.3048, so 10 ft becomes 3.048 m.
        Dim result As Double

        ' A missing unit is reported through Application.ReportError and answered with 1 at once,
        ' so TryGetConversionFactor and its own reports are never reached from here for that case.
        If fromUnit Is Nothing OrElse toUnit Is Nothing Then
            Application.ReportError("Making conversion between units with nothing.")
            Return 1
        End If

        Dim convertionFactor As Double

        ' On a failed inner lookup TryGetConversionFactor can leave convertionFactor at 0, because
        ' Dictionary.TryGetValue writes the default value on a miss. That is why the failure
        ' branch assigns 1 rather than using it.
        If TryGetConversionFactor(fromUnit, toUnit, convertionFactor) Then
            result = convertionFactor
        Else
            result = 1
        End If

        Return result
    End Function

    ''' <summary>
    ''' Finds the factor in DecimalSpaceFactors in two steps: first the row for the source unit's
    ''' name id within its UnitType, then the entry for the target unit's id. The checks run in
    ''' order and the first match decides. factor is written only on the equal-units path and by the
    ''' final table lookup, so on other False paths the caller's value is left as it was.
    ''' </summary>
    Public Function TryGetConversionFactor(fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase, ByRef factor As Double) As Boolean
        ' result starts as the Boolean default False, and any branch that never assigns it returns
        ' False.
        Dim result As Boolean
        Dim unitFactors As Dictionary(Of Integer, Dictionary(Of Integer, Double)) = Nothing
        Dim factors As Dictionary(Of Integer, Double) = Nothing

        If fromUnit Is Nothing Then
            Application.ReportError("Trying to convert something to nothing.")
            result = False

        ElseIf toUnit Is Nothing Then
            Application.ReportError("Trying to convert something to nothing.")
            result = False

        ElseIf fromUnit.UnitType <> toUnit.UnitType Then
            ' Different unit types never convert, for example a length to an area, even though
            ' both are keyed by DimensionalUnitName.
            result = False

        ElseIf fromUnit = toUnit Then
            ' Equality is decided by the = operator of UnitDefinitionBase. When it holds, the
            ' factor is 1 for any unit kind, including OtherUnit and compound units, which the
            ' later branches reject.
            factor = 1.0
            result = True

        ElseIf TypeOf fromUnit Is OtherUnit Then
            ' OtherUnit values have no place in the factor table, so apart from the equality case
            ' above they never get a factor.
            result = False

        ElseIf TypeOf fromUnit Is SimpleUnit Then
            If fromUnit.UnitType = UnitType.Temperature Then
                ' Temperature scales differ by an offset as well as a scale, so no single
                ' multiplier exists. TryConvertMeasureValue handles them with formulas and never
                ' calls this method for them.
                result = False

            ElseIf DecimalSpaceFactors.TryGetValue(fromUnit.UnitType, unitFactors) Then
                ' Only fromUnit's kind has been checked. toUnit must also be a SimpleUnit here,
                ' because it is cast with CType below.
                Dim fromSimpleUnit As SimpleUnit = CType(fromUnit, SimpleUnit)

                If unitFactors.TryGetValue(fromSimpleUnit.UnitNameId(), factors) Then
                    Dim toSimpleUnit As SimpleUnit = CType(toUnit, SimpleUnit)
                    ' Example: in the Length table, Millimetre to Inch gives 0.0393700787401575.
                    ' If the target id is missing from the row, TryGetValue returns False and sets
                    ' factor to 0.
                    result = factors.TryGetValue(toSimpleUnit.UnitNameId(), factor)
                Else
                    result = False
                End If
            Else
                result = False
            End If

        ElseIf TypeOf fromUnit Is CompoundUnit Then
            ' No path in this compound-unit branch sets result to True, so compound units get
            ' False here unless the equality check above already matched.
            If fromUnit.UnitType = UnitType.ThermalTransmittance Then
                result = False
            ElseIf fromUnit.UnitType = UnitType.VolumetricFlowrate Then
                result = False
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tells if conversion between units is possible, decimal or not
    ''' </summary>
    ''' <param name="fromUnit">To test source unit</param>
    ''' <param name="toUnit">To test target unit</param>
    ''' <returns>Boolean True=convertable</returns>
    Public Function CanConvertMeasureValue(fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase) As Boolean
        ' Tells whether a conversion is possible without performing one. A temperature unit paired
        ' with a unit of the same UnitType is always reported convertible, because temperatures
        ' are converted by formula rather than by table. Every other same-type pair is decided by
        ' whether TryGetConversionFactor finds a factor.
        Dim result As Boolean

        If fromUnit Is Nothing Then
            Application.ReportError("Trying to convert something to nothing.")
            result = False
        Else
            If toUnit Is Nothing Then
                Application.ReportError("Trying to convert something to nothing.")
                result = False
            Else
                If fromUnit.UnitType = toUnit.UnitType Then
                    If TypeOf fromUnit Is TemperatureUnit Then
                        result = True
                    Else
                        ' The literal 1.0 is passed to the ByRef factor parameter. Visual Basic
                        ' passes a temporary copy, so the factor found is discarded and only the
                        ' Boolean is used.
                        result = TryGetConversionFactor(fromUnit, toUnit, 1.0)
                    End If
                Else
                    result = False
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the current rounding object of the unit or nothing if it is not set up
    ''' </summary>
    ''' <param name="unit">Unit definition we need the rounding for</param>
    ''' <returns>Decimal or fraction rounding, nothing if not found</returns>
    Public Function GetRounding(unit As UnitDefinitionBase) As RoundingBase
        ' Each unit kind has its own source of rounding. An OtherUnit carries it on its own
        ' Rounding property, a SimpleUnit is looked up in Roundings by UnitType and then by
        ' UnitNameId(), and any other kind, such as a compound unit, gets Nothing. Example: a
        ' SimpleUnit of type Length whose id is Foot yields the dual fraction rounding set up in
        ' the constructor.
        Dim result As RoundingBase
        Dim roundLevel As Dictionary(Of Integer, RoundingBase) = Nothing
        Dim rounding As RoundingBase = Nothing

        If unit Is Nothing Then
            result = Nothing

        ElseIf TypeOf unit Is OtherUnit Then
            result = CType(unit, OtherUnit).Rounding

        ElseIf TypeOf unit Is SimpleUnit Then
            If Roundings.TryGetValue(unit.UnitType, roundLevel) Then
                ' A Nothing stored by SetRounding also comes back as Nothing, since TryGetValue
                ' succeeds and returns that stored value.
                If roundLevel.TryGetValue(CType(unit, SimpleUnit).UnitNameId(), rounding) Then
                    result = rounding
                Else
                    result = Nothing
                End If
            Else
                result = Nothing
            End If

        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tells if current rounding is decimal
    ''' </summary>
    ''' <param name="unit">Unit definiton that can be simple unit, compound or other unit depending on context</param>
    ''' <returns>Boolean- true is decimal</returns>
    Public Function HasDecimalRounding(unit As UnitDefinitionBase) As Boolean
        ' True only for a DecimalRounding instance. Fraction roundings give False, and so do a
        ' missing entry and a Nothing unit, because GetRounding returns Nothing for both of those.
        Dim rounding As RoundingBase = GetRounding(unit)
        Dim result As Boolean

        If rounding Is Nothing Then
            result = False
        Else
            result = TypeOf rounding Is DecimalRounding
        End If

        Return result
    End Function

    ''' <summary>
    ''' Stores a rounding that later GetRounding, GetRoundedValue and MeasureValueString calls will
    ''' use. For a SimpleUnit, the entry for its UnitNameId() is added or replaced through the
    ''' indexer, so setting the same unit twice keeps the last rounding. For an OtherUnit, the
    ''' rounding goes onto the unit object itself rather than the table. Any other kind returns
    ''' False.
    ''' </summary>
    Public Function SetRounding(unit As UnitDefinitionBase, rounding As RoundingBase) As Boolean
        Dim result As Boolean
        Dim targetMap As Dictionary(Of Integer, RoundingBase) = Nothing

        ' A UnitType with no map yet, such as Force, first gets an empty one so the indexer
        ' assignment below has somewhere to write. This runs before the unit kind is checked, so
        ' an OtherUnit or compound unit also leaves an empty map behind.
        If Not Roundings.ContainsKey(unit.UnitType) Then
            ' the map is missing, adding it
            Roundings.Add(unit.UnitType, New Dictionary(Of Integer, RoundingBase))
        End If

        ' map what should be changed
        targetMap = Roundings(unit.UnitType)

        If TypeOf unit Is OtherUnit Then
            CType(unit, OtherUnit).Rounding = rounding
            result = True
        ElseIf TypeOf unit Is SimpleUnit Then
            ' Example: giving a SimpleUnit of type Mass with id Pound a DecimalRounding(2) adds
            ' its first entry. After that, MeasureValueString shows that unit with two decimals
            ' instead of the plain value.
            targetMap(CType(unit, SimpleUnit).UnitNameId()) = rounding
            result = True
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Rounds value according to decimal rounding properties, does NOT work for fractions!
    ''' !!!Should be used for text boxes!!
    ''' </summary>
    ''' <param name="value">Double of value to round-</param>
    ''' <param name="rounding">DecimalRounding setup object</param>
    ''' <returns>Double of rounded value, fraction NOT supported-</returns>
    Public Function GetRoundedValue(value As Double, rounding As DecimalRounding) As Double
        Dim decimals As Integer
        ' The decimal count from RoundValue is dropped here. The returned value may carry more
        ' decimals than rounding.Decimals when rounding to that count would give zero.
        Return RoundValue(value, rounding, decimals)
    End Function

    ''' <summary>
    ''' Rounds a value to the decimals of the rounding, adding decimals until the rounded value is not zero
    ''' </summary>
    ''' <param name="value">Double of value to round</param>
    ''' <param name="rounding">DecimalRounding setup object</param>
    ''' <param name="decimals">OUT the decimals used for rounding</param>
    ''' <returns>Double of rounded value</returns>
    Private Function RoundValue(value As Double, rounding As DecimalRounding, ByRef decimals As Integer) As Double
        ' Starts at rounding.Decimals and adds one decimal at a time until Math.Round no longer
        ' gives zero, so small non-zero values stay visible. Example: 0.0004 with 3 decimals
        ' rounds to 0 at 3 digits and to 0.0004 at 4, so the result is 0.0004 and decimals is 4.
        ' MeasureValueString uses the returned decimals to build its number format.
        Dim result As Double
        Dim roundedValue As Double
        Dim digits As Integer

        ' Zero is answered at once with the configured decimals. Otherwise the loop would run to
        ' its limit without ever finding a non-zero result.
        If value = 0 Then
            decimals = rounding.Decimals
            result = 0
        Else
            digits = rounding.Decimals

            ' The limit of 15 is the largest digit count Math.Round accepts for a Double. If even
            ' 15 digits round to zero, the result is 0 and decimals is 15.
            Do While digits <= 15
                decimals = digits
                ' Math.Round without a MidpointRounding argument rounds halves to even, so 2.5
                ' with 0 decimals gives 2 and 3.5 gives 4.
                roundedValue = Math.Round(value, decimals)

                If roundedValue <> 0 Then
                    Exit Do
                End If

                digits += 1
            Loop

            result = roundedValue
        End If

        Return result
    End Function

    ''' <summary>
    ''' Wrapper function for rounding specified value according to the measure rounding of the unit specified
    ''' </summary>
    ''' <param name="value">Double of value to round-</param>
    ''' <param name="unit">UnitUtility definition</param>
    ''' <returns>Double of rounded value, fraction not supported-</returns>
    Public Function GetRoundedValue(value As Double, unit As UnitDefinitionBase) As Double
        ' Only a decimal rounding changes the value. A missing rounding or a fraction rounding
        ' returns the value as it is, because fractions are applied only when MeasureValueString
        ' builds text.
        Dim result As Double
        Dim rounding As RoundingBase = GetRounding(unit)

        If rounding Is Nothing Then
            result = value
        ElseIf rounding.RoundingType = RoundingType.Decimal Then
            ' The branch is chosen by RoundingType rather than TypeOf, so this cast needs every
            ' rounding that reports Decimal to be a DecimalRounding.
            result = GetRoundedValue(value, CType(rounding, DecimalRounding))
        Else
            result = value
        End If

        Return result
    End Function

    ''' <summary>
    ''' Scales by powers of 1000, not 1024, and rounds to three decimals before Double.ToString
    ''' formats the number in the current culture. Examples: 999 gives 999 byte, 1500 gives 1.5
    ''' kbyte, and any size from 1000000000 up is shown in Gbyte. A negative size is below 1000 and
    ''' so is shown in bytes.
    ''' </summary>
    Public Function BytesAsString(bytes As Long) As String
        Dim result As String
        Dim dValue As Double

        If bytes < 1000 Then
            result = bytes.ToString + " byte"
        ElseIf bytes < 1000000 Then   ' thousands
            dValue = Math.Round(bytes / 1000, 3)

            result = dValue.ToString + " kbyte"
        ElseIf bytes < 1000000000 Then   ' millions
            ' Example: 1234567 bytes gives Math.Round(1.234567, 3) = 1.235, shown as 1.235 Mbyte.
            dValue = Math.Round(bytes / 1000000, 3)

            result = dValue.ToString + " Mbyte"
        Else  ' billions
            dValue = Math.Round(bytes / 1000000000, 3)

            result = dValue.ToString + " Gbyte"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Converts double value from one unit to another- not rounding is done, original value is returned if unit conversion is not possible
    ''' </summary>
    ''' <param name="value">Double value to convert-</param>
    ''' <param name="fromUnit">UnitUtility Definition Base to conver from</param>
    ''' <param name="toUnit">UnitUtility definition base to convert value to</param>
    ''' <returns>Double of new unit value, original value is this attempt failes-</returns>
    Public Function ConvertMeasureValue(value As Double, fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase) As Double
        ' Falls back to the input value when TryConvertMeasureValue reports failure. Callers
        ' therefore cannot tell an unconvertible pair from a conversion that leaves the number
        ' unchanged. No rounding is applied on either path.
        Dim result As Double
        Dim newValue As Double

        If TryConvertMeasureValue(value, fromUnit, toUnit, newValue) Then
            result = newValue
        Else
            result = value
        End If

        Return result
    End Function

    ''' <summary>
    ''' Conversion from a unit value to another unit value returns false if failed, in this case value is not set, true otherwise
    ''' </summary>
    ''' <param name="value">Double of value to convert</param>
    ''' <param name="fromUnit">The base unit to convert from</param>
    ''' <param name="toUnit">The target unit to cnvert to</param>
    ''' <param name="convertedValue">The converted value</param>
    ''' <returns>Boolean true if conversion is made succesful</returns>
    Public Function TryConvertMeasureValue(value As Double, fromUnit As UnitDefinitionBase, toUnit As UnitDefinitionBase, ByRef convertedValue As Double) As Boolean
        ' The guards run in order: missing units (reported), different UnitType, then OtherUnit.
        ' Simple temperature units are converted by formula, other simple units by multiplying
        ' with GetConversionFactor, and any other kind, such as a compound unit, returns False.
        ' convertedValue is written only on the paths that return True.
        Dim result As Boolean
        Dim factor As Double
        Dim fromTempUnit As TemperatureUnit
        Dim toTempUnit As TemperatureUnit
        Dim fromUnitName As TemperatureUnitName
        Dim toUnitName As TemperatureUnitName

        If fromUnit Is Nothing Then    ' cannot convert nothing
            Application.ReportError("Cannot convert")
            result = False

        ElseIf toUnit Is Nothing Then
            Application.ReportError("Cannot convert")
            result = False

        ElseIf fromUnit.UnitType <> toUnit.UnitType Then
            result = False

        ElseIf TypeOf fromUnit Is OtherUnit Then
            result = False

        ElseIf TypeOf fromUnit Is SimpleUnit Then
            ' Temperature is tested before the table path because it needs an offset. toUnit is
            ' cast to TemperatureUnit on the basis of the matching UnitType checked above.
            If TypeOf fromUnit Is TemperatureUnit Then
                fromTempUnit = CType(fromUnit, TemperatureUnit)
                toTempUnit = CType(toUnit, TemperatureUnit)

                ' The same scale returns the value unchanged, without passing through any formula.
                If fromTempUnit.UnitName = toTempUnit.UnitName Then
                    convertedValue = value
                    result = True
                Else
                    fromUnitName = fromTempUnit.UnitName

                    ' Each source scale handles two targets. A target outside the three named
                    ' scales, such as Unknown, leaves result False and convertedValue untouched.
                    Select Case fromUnitName
                        Case TemperatureUnitName.Kelvin
                            toUnitName = toTempUnit.UnitName

                            ' to celsius
                            If toUnitName = TemperatureUnitName.Celcius Then
                                ' Example: 300 K gives 300 − 273.15 = 26.85 °C.
                                convertedValue = value - 273.15
                                result = True
                            ElseIf toUnitName = TemperatureUnitName.Farenheit Then
                                ' to farenheit
                                convertedValue = (value - 273.15) * 9.0 / 5.0 + 32.0
                                ' Kelvin to Fahrenheit goes through Celsius first: 300 K is 26.85
                                ' °C, and 26.85 × 9/5 + 32 gives 80.33 °F.
                                result = True
                            End If

                        Case TemperatureUnitName.Celcius
                            toUnitName = toTempUnit.UnitName

                            ' to kelvin
                            If toUnitName = TemperatureUnitName.Kelvin Then
                                ' Example: 20 °C gives 20 + 273.15 = 293.15 K.
                                convertedValue = value + 273.15
                                result = True
                            ElseIf toUnitName = TemperatureUnitName.Farenheit Then
                                ' to farenheit
                                convertedValue = value * 9.0 / 5.0 + 32.0
                                ' Example: 20 °C gives 20 × 9/5 + 32 = 68 °F.
                                result = True
                            End If

                        Case TemperatureUnitName.Farenheit
                            toUnitName = toTempUnit.UnitName

                            ' to kelvin
                            If toUnitName = TemperatureUnitName.Kelvin Then
                                ' Example: 212 °F gives (212 − 32) × 5/9 + 273.15 = 373.15 K.
                                convertedValue = (value - 32.0) * (5.0 / 9.0) + 273.15
                                result = True
                            ElseIf toUnitName = TemperatureUnitName.Celcius Then
                                ' to celsius
                                convertedValue = (value - 32.0) * (5.0 / 9.0)
                                ' Example: 212 °F gives (212 − 32) × 5/9 = 100 °C.
                                result = True
                            End If

                        Case Else
                            ' An Unknown source scale, or any scale not listed above, cannot be
                            ' converted.
                            result = False
                    End Select
                End If
            Else
                ' normal length, area, volume etc
                factor = GetConversionFactor(fromUnit, toUnit)
                ' GetConversionFactor returns 1 when no table factor exists, so this path returns
                ' True even for a pair missing from DecimalSpaceFactors, with the value unchanged.
                ' Example: 2.5 kg to g gives 2.5 × 1000 = 2500.
                convertedValue = value * factor
                result = True
            End If

        Else
            ' Compound units and any other non-simple kind end here and are not converted by this
            ' method.
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives a measure value formatted string of a value and unit specified
    ''' </summary>
    ''' <param name="value">Double decimal value to be displayed on the measure string-</param>
    ''' <param name="unit">UnitUtility definition base giving the unit symbol and type-</param>
    ''' <returns>String that is the value with the unit symbol</returns>
    Public Function MeasureValueString(value As Double, unit As UnitDefinitionBase) As String
        ' Builds display text according to the unit's rounding kind. A decimal rounding goes
        ' through RoundValue and a custom numeric format. A single fraction becomes
        ' whole-and-fraction text with the rounding's Sign suffix. A dual fraction prints a major
        ' whole part and a fractional minor part. A unit without a rounding gets the plain value
        ' text followed by its symbol.
        Dim result As String
        Dim rounding As RoundingBase
        Dim decimals As Integer = -1

        If unit Is Nothing Then
            ' With no unit, only the value's own ToString text is returned.
            result = value.ToString + ""
        Else
            rounding = GetRounding(unit)

            If rounding Is Nothing Then
                ' No space is inserted here, so a value of 3.5 with a symbol X gives 3.5X, unlike
                ' the decimal branch, which puts a space before the symbol.
                result = value.ToString + unit.UnitSymbol

            ElseIf TypeOf rounding Is DecimalRounding Then
                Dim dValue As Double
                Dim numberFormat As String

                dValue = RoundValue(value, CType(rounding, DecimalRounding), decimals)
                ' The zeros after the point are digit placeholders, and the symbol follows a
                ' space. With 4 decimals and symbol m the format is 0.0000 m, so 0.0004 prints as
                ' 0.0004 m.
                numberFormat = String.Format("0.{0} {1}", New String("0"c, decimals), unit.UnitSymbol)
                ' TrimStart removes any leading white space from the formatted text. Trailing
                ' white space is kept.
                result = dValue.ToString(numberFormat).TrimStart()

            ElseIf TypeOf rounding Is FractionRounding Then
                Dim fractionRound As FractionRounding = CType(rounding, FractionRounding)
                ' The four cases below choose which parts to print. If both Whole and Numerator
                ' are zero, the text is 0 and the Sign. If Whole is zero, the text is 0 and the
                ' reduced fraction, for example 0 3/8 and the sign. If Numerator is zero, only the
                ' whole part is printed. Otherwise the text is the whole part and the reduced
                ' fraction, for example 2 1/4 and the sign.
                Dim fractionValue As New FractionValue(value, fractionRound.Denominator)

                If fractionValue.Whole = 0 And fractionValue.Numerator = 0 Then
                    result = String.Format("0{0}", fractionRound.Sign)

                ElseIf fractionValue.Whole = 0 Then  ' express fraction
                    result = String.Format("0 {0}/{1}{2}", fractionValue.IrreducibleNumerator, fractionValue.IrreducibleDenominator, fractionRound.Sign)

                ElseIf fractionValue.Numerator = 0 Then
                    result = String.Format("{0}{1}", fractionValue.Whole, fractionRound.Sign)

                Else
                    ' normal , express respectively
                    result = String.Format("{0} {1}/{2}{3}", fractionValue.Whole, fractionValue.IrreducibleNumerator, fractionValue.IrreducibleDenominator, fractionRound.Sign)
                End If

            ElseIf TypeOf rounding Is FractionDualRounding Then
                Dim dualRound As FractionDualRounding = CType(rounding, FractionDualRounding)
                ' The major whole part comes from the dual value, and the minor part comes from
                ' its SecondaryValue. With signs ' and ", the other two layouts read 5' 3" when
                ' the secondary fraction is zero and 5' 3 1/2" when it is not.
                Dim fractionValue As New FractionDualValue(value, dualRound.DenominatorMajor, dualRound.DenominatorMinor)
                Dim secondaryValue As FractionValue = fractionValue.SecondaryValue

                ' When the secondary part is zero, only the major part is printed, for example
                ' 5'.
                If secondaryValue.Whole = 0 AndAlso secondaryValue.Numerator = 0 Then
                    result = String.Format("{0}{1}", fractionValue.Whole, dualRound.SignMajor)

                ElseIf secondaryValue.Numerator = 0 Then
                    result = String.Format("{0}{1} {2}{3}", fractionValue.Whole, dualRound.SignMajor, secondaryValue.Whole, dualRound.SignMinor)

                Else
                    result = String.Format("{0}{1} {2} {3}/{4}{5}", fractionValue.Whole, dualRound.SignMajor, secondaryValue.Whole, secondaryValue.IrreducibleNumerator, secondaryValue.IrreducibleDenominator, dualRound.SignMinor)
                End If

            Else
                ' A rounding of any other RoundingBase type falls back to the plain value text
                ' followed directly by the symbol.
                result = value.ToString + unit.UnitSymbol
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives a formattable pattern for values of the unit specified
    ''' </summary>
    Public Function MeasureValueFormatString(unit As UnitDefinitionBase) As String
        ' Includes the unit symbol by calling the two-argument overload with withUnitSymbol set to
        ' True.
        Return MeasureValueFormatString(unit, True)
    End Function

    ''' <summary>
    ''' Returns a pattern whose shape depends on the rounding. With no rounding or a non-decimal
    ''' rounding it is a composite format such as {0} m. With zero decimals it is a custom numeric
    ''' format such as 0m, with no braces. Otherwise it is a composite format item with a format
    ''' specifier. With withUnitSymbol False the symbol is empty, but the separating space remains
    ''' where the pattern has one.
    ''' </summary>
    Public Function MeasureValueFormatString(unit As UnitDefinitionBase, withUnitSymbol As Boolean) As String
        Dim result As String
        Dim rounding As RoundingBase = GetRounding(unit)
        Dim decimalRound As DecimalRounding
        Dim unitSymbol As String

        ' unit.UnitSymbol is read only when the symbol is wanted. GetRounding above already
        ' accepts a Nothing unit.
        If withUnitSymbol Then
            ' normal format setup
            unitSymbol = unit.UnitSymbol
        Else
            unitSymbol = String.Empty
        End If

        If rounding Is Nothing Then
            result = String.Format("{{0}} {0}", unitSymbol)
        Else
            If TypeOf rounding Is DecimalRounding Then
                ' decimal
                decimalRound = CType(rounding, DecimalRounding)

                If decimalRound.Decimals = 0 Then
                    result = String.Format("0{0}", unitSymbol)
                Else
                    ' The decimals are written as repeated 0 characters after F, so Decimals 3
                    ' with symbol m builds the string {0:F000} m.
                    result = String.Format("{{0:F{0}}} {1}", New String("0"c, decimalRound.Decimals), unitSymbol)
                End If
            Else
                result = String.Format("{{0}} {0}", unitSymbol)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tries to get a unit definition by its English symbol- if failed then a false will be returned and value is unchanged-
    ''' If succesful then a true will be returned and value will contain the unit definition- a derived unit definition is made
    ''' eg. m3/s will be generated dynamically if not stored-
    ''' </summary>
    ''' <param name="symbol">String English unit symbol, eg.'m3/s'.</param>
    ''' <param name="value">OUT Target storage variable that references a unit definition- this value is not changed if unsuccesful</param>
    ''' <returns>Boolean true if unit found.</returns>
    Public Function TryGetUnitDefinition(symbol As String, ByRef value As UnitDefinitionBase) As Boolean
        ' Delegates to GetUnitDefinition and writes value only on success, so the caller's
        ' previous reference survives a failed lookup.
        Dim unit As UnitDefinitionBase = GetUnitDefinition(symbol)
        Dim result As Boolean

        If unit Is Nothing Then
            result = False
        Else
            value = unit
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets a unit definition by its English symbol or nothing if failed to retrieve or create
    ''' eg. m3/s will be generated dynamically if not stored-
    ''' </summary>
    ''' <param name="symbol">String English unit symbol, eg.'m3/s'.</param>
    ''' <returns>Created or stored base unit, nothing if failed to generate.</returns>
    Public Function GetUnitDefinition(symbol As String) As UnitDefinitionBase
        ' Resolves a symbol in three stages. First it checks a fixed list of simple symbols,
        ' compared without regard to case. Next it tries an a/b compound form, built from
        ' recursive lookups of its parts. Last it searches the alias collection. The fixed and
        ' compound cases create new unit objects on each call, while an alias returns its stored
        ' BaseUnit.
        Dim result As UnitDefinitionBase
        Dim uuitSymbol As String
        Dim splitString() As String
        Dim numerator As UnitDefinitionBase
        Dim denominator As UnitDefinitionBase
        Dim secondDenominator As UnitDefinitionBase
        Dim foundAlias As UnitAlias = Nothing

        If String.IsNullOrEmpty(symbol) Then
            Return Nothing
        End If

        ' Trim and ToLower make matching case-insensitive, so MHZ, MHz and mhz all give MegaHertz.
        ' After lowering, no two symbols in the chain are equal, so the order of the ElseIf
        ' branches does not change any result. ToLower uses the current culture.
        uuitSymbol = symbol.Trim.ToLower ' unit symbols are compared in lowercase

        If (uuitSymbol = "pcs") Then
            result = New CountUnit(CountUnitName.Piece)

        ElseIf (uuitSymbol = "m".ToLower()) Then
            result = New LengthUnit(DimensionalUnitName.Metre)
        ElseIf (uuitSymbol = "cm".ToLower()) Then
            result = New LengthUnit(DimensionalUnitName.Centimetre)
        ElseIf (uuitSymbol = "mm".ToLower()) Then
            result = New LengthUnit(DimensionalUnitName.Millimetre)
        ElseIf (uuitSymbol = "''".ToLower()) Then
            ' The inch is written as two apostrophes rather than a double-quote character. A
            ' single apostrophe is the foot.
            result = New LengthUnit(DimensionalUnitName.Inch)
        ElseIf (uuitSymbol = "'".ToLower()) Then
            result = New LengthUnit(DimensionalUnitName.Foot)
        ElseIf (uuitSymbol = "yd".ToLower()) Then
            result = New LengthUnit(DimensionalUnitName.Yard)

        ElseIf (uuitSymbol = "m2".ToLower()) Then
            ' The 2 and 3 suffixes map to AreaUnit and VolumeUnit built on the linear unit name,
            ' which is how the Roundings and DecimalSpaceFactors keys for those types are reached.
            result = New AreaUnit(DimensionalUnitName.Metre)
        ElseIf (uuitSymbol = "cm2".ToLower()) Then
            result = New AreaUnit(DimensionalUnitName.Centimetre)
        ElseIf (uuitSymbol = "mm2".ToLower()) Then
            result = New AreaUnit(DimensionalUnitName.Millimetre)
        ElseIf (uuitSymbol = "in2".ToLower()) Then
            result = New AreaUnit(DimensionalUnitName.Inch)
        ElseIf (uuitSymbol = "ft2".ToLower()) Then
            result = New AreaUnit(DimensionalUnitName.Foot)
        ElseIf (uuitSymbol = "yd2".ToLower()) Then
            result = New AreaUnit(DimensionalUnitName.Yard)

        ElseIf (uuitSymbol = "m3".ToLower()) Then
            result = New VolumeUnit(DimensionalUnitName.Metre)
        ElseIf (uuitSymbol = "cm3".ToLower()) Then
            result = New VolumeUnit(DimensionalUnitName.Centimetre)
        ElseIf (uuitSymbol = "mm3".ToLower()) Then
            result = New VolumeUnit(DimensionalUnitName.Millimetre)
        ElseIf (uuitSymbol = "in3".ToLower()) Then
            result = New VolumeUnit(DimensionalUnitName.Inch)
        ElseIf (uuitSymbol = "ft3".ToLower()) Then
            result = New VolumeUnit(DimensionalUnitName.Foot)
        ElseIf (uuitSymbol = "yd3".ToLower()) Then
            result = New VolumeUnit(DimensionalUnitName.Yard)

        ElseIf (uuitSymbol = "g".ToLower()) Then
            result = New MassUnit(MassUnitName.Gram)
        ElseIf (uuitSymbol = "kg".ToLower()) Then
            result = New MassUnit(MassUnitName.Kilogram)
        ElseIf (uuitSymbol = "t".ToLower()) Then
            ' metric ton
            result = New MassUnit(MassUnitName.MetricTon)
        ElseIf (uuitSymbol = "oz".ToLower()) Then
            ' DryOunce and Pound have rows in the Mass factor table but no entry in the Mass
            ' rounding map.
            result = New MassUnit(MassUnitName.DryOunce)
        ElseIf (uuitSymbol = "lb".ToLower()) Then
            result = New MassUnit(MassUnitName.Pound)

        ElseIf (uuitSymbol = "deg".ToLower()) Then
            result = New AngleUnit(AngleUnitName.Degree)
        ElseIf (uuitSymbol = "rad".ToLower()) Then
            result = New AngleUnit(AngleUnitName.Radian)

        ElseIf (uuitSymbol = "K".ToLower()) Then
            ' K, °C and °F are compared as k, °c and °f, so a bare k also resolves to Kelvin.
            result = New TemperatureUnit(TemperatureUnitName.Kelvin)
        ElseIf (uuitSymbol = "°C".ToLower()) Then
            result = New TemperatureUnit(TemperatureUnitName.Celcius)
        ElseIf (uuitSymbol = "°F".ToLower()) Then
            result = New TemperatureUnit(TemperatureUnitName.Farenheit)

        ElseIf (uuitSymbol = "s".ToLower()) Then
            ' The day and year symbols are d and y, while week and month are spelled out.
            result = New TimeUnit(TimeUnitName.Second)
        ElseIf (uuitSymbol = "min".ToLower()) Then
            result = New TimeUnit(TimeUnitName.Minute)
        ElseIf (uuitSymbol = "h".ToLower()) Then
            result = New TimeUnit(TimeUnitName.Hour)
        ElseIf (uuitSymbol = "d".ToLower()) Then
            result = New TimeUnit(TimeUnitName.Day)
        ElseIf (uuitSymbol = "week".ToLower()) Then
            result = New TimeUnit(TimeUnitName.Week)
        ElseIf (uuitSymbol = "month".ToLower()) Then
            result = New TimeUnit(TimeUnitName.Month)
        ElseIf (uuitSymbol = "y".ToLower()) Then
            result = New TimeUnit(TimeUnitName.Year)

        ElseIf (uuitSymbol = "W".ToLower()) Then
            result = New PowerUnit(PowerUnitName.Watt)
        ElseIf (uuitSymbol = "kW".ToLower()) Then
            result = New PowerUnit(PowerUnitName.KiloWatt)
        ElseIf (uuitSymbol = "MW".ToLower()) Then
            result = New PowerUnit(PowerUnitName.MegaWatt)

        ElseIf (uuitSymbol = "Pa".ToLower()) Then
            result = New PressureUnit(PressureUnitName.Pascal)
        ElseIf (uuitSymbol = "kPa".ToLower()) Then
            result = New PressureUnit(PressureUnitName.KiloPascal)

        ElseIf (uuitSymbol = "N".ToLower()) Then
            ' The force, current, voltage and frequency symbols resolve here and have conversion
            ' factors, but GetUnitTypeSymbols lists none of them.
            result = New ForceUnit(ForceUnitName.Newton)
        ElseIf (uuitSymbol = "kN".ToLower()) Then
            result = New ForceUnit(ForceUnitName.KiloNewton)

        ElseIf (uuitSymbol = "A".ToLower()) Then
            result = New ElectricCurrentUnit(ElectricCurrentUnitName.Ampere)
        ElseIf (uuitSymbol = "mA".ToLower()) Then
            result = New ElectricCurrentUnit(ElectricCurrentUnitName.MilliAmpere)

        ElseIf (uuitSymbol = "V".ToLower()) Then
            result = New ElectricVoltageUnit(ElectricVoltageUnitName.Volt)
        ElseIf (uuitSymbol = "kV".ToLower()) Then
            result = New ElectricVoltageUnit(ElectricVoltageUnitName.KiloVolt)

        ElseIf (uuitSymbol = "Hz".ToLower()) Then
            result = New FrequencyUnit(FrequencyUnitName.Hertz)
        ElseIf (uuitSymbol = "kHz".ToLower()) Then
            result = New FrequencyUnit(FrequencyUnitName.KiloHertz)
        ElseIf (uuitSymbol = "MHz".ToLower()) Then
            result = New FrequencyUnit(FrequencyUnitName.MegaHertz)
        ElseIf (uuitSymbol = "GHz".ToLower()) Then
            result = New FrequencyUnit(FrequencyUnitName.GigaHertz)

        Else
            ' compound unit, only parse symbol at '/' place
            result = Nothing
            ' The split uses the original symbol, not the trimmed, lower-cased one. Each part is
            ' trimmed and resolved by a recursive call, which lowers it again. Only a single slash
            ' is accepted: m3/s splits into two parts, while a/b/c gives three and goes straight
            ' to the alias lookup.
            splitString = symbol.Split("/"c)

            If splitString.Length = 2 Then
                Dim numeratorSymbol As String = splitString(0).Trim
                Dim denominatorSymbol As String = splitString(1).Trim

                numerator = GetUnitDefinition(numeratorSymbol)

                If numerator IsNot Nothing Then
                    ' the denominator can hold several units separated by space
                    Dim denominators() As String = denominatorSymbol.Split(" "c)
                    Dim denominatorCount As Integer = denominators.Length

                    If denominatorCount = 1 Then
                        denominator = GetUnitDefinition(denominators(0))

                        If denominator IsNot Nothing Then
                            ' Only two one-denominator pairs build a unit. Volume over time, as in
                            ' m3/s, gives a VolumetricFlowrateUnit, and length over time, as in
                            ' m/s, gives a LinearVelocityUnit. Any other pair, such as kg/m3,
                            ' leaves result Nothing and goes on to the alias lookup.
                            If TypeOf numerator Is VolumeUnit And TypeOf denominator Is TimeUnit Then
                                result = New VolumetricFlowrateUnit(CType(numerator, VolumeUnit), CType(denominator, TimeUnit))
                            ElseIf TypeOf numerator Is LengthUnit And TypeOf denominator Is TimeUnit Then
                                result = New LinearVelocityUnit(CType(numerator, LengthUnit), CType(denominator, TimeUnit))
                            End If
                        End If

                    ElseIf denominatorCount = 2 Then
                        denominator = GetUnitDefinition(denominators(0))
                        secondDenominator = GetUnitDefinition(denominators(1))

                        If denominator IsNot Nothing And secondDenominator IsNot Nothing Then
                            ' A ThermalTransmittanceUnit is built only for power over area and
                            ' then temperature, in that order, as in W/m2 K. Writing the
                            ' denominators as K m2 is not recognised.
                            If TypeOf numerator Is PowerUnit And TypeOf denominator Is AreaUnit And TypeOf secondDenominator Is TemperatureUnit Then
                                '  U-value unit
                                result = New ThermalTransmittanceUnit(CType(numerator, PowerUnit), CType(denominator, AreaUnit), CType(secondDenominator, TemperatureUnit))
                            End If
                        End If
                    End If
                End If
            End If

            ' Compound symbols that failed to parse, and any other unmatched text, are looked up
            ' as aliases with the untouched symbol rather than the lower-cased one, so case
            ' handling here is whatever UnitAliasCollection.TryGetUnitAlias does.
            If result Is Nothing Then
                If UnitAliases.TryGetUnitAlias(symbol, foundAlias) Then
                    result = foundAlias.BaseUnit
                Else
                    result = Nothing
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Get a pre filtered list of unit symbols that can be used as base unit for this unit type
    ''' </summary>
    ''' <param name="type">The type of unit to filter for</param>
    ''' <returns>A string list of unit symbols</returns>
    Public Function GetUnitTypeSymbols(type As UnitType) As ObjectModel.ReadOnlyCollection(Of String)
        ' This overload excludes aliases.
        Return GetUnitTypeSymbols(type, False)
    End Function

    Public Function GetUnitTypeSymbols(type As UnitType, includeUnitAliases As Boolean) As ObjectModel.ReadOnlyCollection(Of String)
        ' The lists hold the same symbols that GetUnitDefinition recognises for each type. Types
        ' with no Case here, such as Force, ElectricCurrent, Frequency or the compound types, give
        ' an empty list unless aliases are included.
        Dim result As New List(Of String)

        Select Case type
            Case UnitType.Count
                result.Add("pcs")
            Case UnitType.Length
                result.Add("mm")
                result.Add("cm")
                result.Add("m")
                result.Add("''")
                result.Add("'")
                result.Add("yd")
            Case UnitType.Area
                result.Add("mm2")
                result.Add("cm2")
                result.Add("m2")
                result.Add("in2")
                result.Add("ft2")
                result.Add("yd2")
            Case UnitType.Volume
                result.Add("mm3")
                result.Add("cm3")
                result.Add("m3")
                result.Add("in3")
                result.Add("ft3")
                result.Add("yd3")
            Case UnitType.Mass
                result.Add("g")
                result.Add("kg")
                result.Add("t")
                result.Add("oz")
                result.Add("lb")
            Case UnitType.Angle
                result.Add("deg")
                result.Add("rad")
            Case UnitType.Temperature
                result.Add("°C")
                result.Add("°F")
                result.Add("K")
            Case UnitType.Time
                result.Add("s")
                result.Add("min")
                result.Add("h")
                result.Add("d")
                result.Add("week")
                result.Add("month")
                result.Add("y")
            Case UnitType.Power
                result.Add("W")
                result.Add("kW")
                result.Add("MW")
            Case UnitType.Pressure
                result.Add("Pa")
                result.Add("kPa")
        End Select

        If includeUnitAliases Then
            ' Alias symbols are added after the built-in ones, using the aliases that
            ' GetUnitTypeAliases returns for the same type.
            For Each var As UnitAlias In UnitAliases.GetUnitTypeAliases(type)
                result.Add(var.Symbol)
            Next
        End If

        ' A new list is built on each call, and AsReadOnly wraps it so callers cannot change it.
        Return result.AsReadOnly
    End Function

    Public Sub AddUnitAlias(symbol As String, baseUnit As UnitDefinitionBase)
        ' After this call the alias is found by GetUnitDefinition and TryGetUnitAlias, and by
        ' GetUnitTypeSymbols when includeUnitAliases is True. Handling of a duplicate symbol is
        ' left to UnitAliasCollection.Add.
        UnitAliases.Add(symbol, baseUnit, 1)
    End Sub

    ''' <summary>
    ''' File size as text, as Application.MemoryToString gives it.
    ''' </summary>
    Public Function FormatFileSize(size As Long) As String
        Return Application.MemoryToString(size)
    End Function

    Public Function TryGetUnitAlias(symbol As String, ByRef item As UnitAlias) As Boolean
        ' Unlike GetUnitDefinition, this searches only the aliases, not the built-in symbols.
        Return UnitAliases.TryGetUnitAlias(symbol, item)
    End Function

    ''' <summary>
    ''' Gets or sets the user count unit
    ''' </summary>
    ''' <value>CountUnit</value>
    ''' <returns>CountUnit</returns>
    Public Property UserCountUnit() As CountUnit
        Get
            ' Every user-unit property here follows one pattern. The backing field is Nothing
            ' until it is set, and the getter then returns a new placeholder instead of Nothing;
            ' the matching Has property tells whether a real unit was set. Assigning Nothing
            ' returns the property to the unset state. Because each unset read builds a new
            ' object, two reads give different instances.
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
    ''' Gets if user count unit is setup for this application
    ''' </summary>
    ''' <value>Boolean is unit setup</value>
    ''' <returns>Boolean if unit setup</returns>
    Public ReadOnly Property HasUserCountUnit() As Boolean
        Get
            ' Reads the field directly, because the getter above never returns Nothing.
            Return (_userCountUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user length unit
    ''' </summary>
    ''' <value>LengthUnit Application-</value>
    ''' <returns>LengthUnit Application-</returns>
    Public Property UserLengthUnit() As LengthUnit
        Get
            If _userLengthUnit Is Nothing Then
                Return New LengthUnit(DimensionalUnitName.Unknown)
            Else
                Return _userLengthUnit
            End If
        End Get
        Set(value As LengthUnit)
            _userLengthUnit = value
        End Set
    End Property
    ''' <summary>
    ''' Use this to tell a chosen length unit from the Unknown placeholder the getter returns.
    ''' </summary>
    Public ReadOnly Property HasUserLengthUnit() As Boolean
        Get
            Return (_userLengthUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user area unit
    ''' </summary>
    ''' <value>AreaUnit Application-</value>
    ''' <returns>AreaUnit Application-</returns>
    Public Property UserAreaUnit() As AreaUnit
        Get
            If _userAreaUnit Is Nothing Then
                Return New AreaUnit(DimensionalUnitName.Unknown)
            Else
                Return _userAreaUnit
            End If
        End Get
        Set(value As AreaUnit)
            _userAreaUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserAreaUnit() As Boolean
        Get
            Return (_userAreaUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user volume unit
    ''' </summary>
    ''' <value>VolumeUnit Application-</value>
    ''' <returns>VolumeUnit Application-</returns>
    Public Property UserVolumeUnit() As VolumeUnit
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
    Public ReadOnly Property HasUserVolumeUnit() As Boolean
        Get
            Return (_userVolumeUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user mass unit
    ''' </summary>
    ''' <value>MassUnit Application-</value>
    ''' <returns>MassUnit Application-</returns>
    Public Property UserMassUnit() As MassUnit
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
    Public ReadOnly Property HasUserMassUnit() As Boolean
        Get
            Return (_userMassUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user angle unit
    ''' </summary>
    ''' <value>AngleUnit Application-</value>
    ''' <returns>AngleUnit Application-</returns>
    Public Property UserAngleUnit() As AngleUnit
        Get
            If _userAngleUnit Is Nothing Then
                Return New AngleUnit(AngleUnitName.Unknown)
            End If

            Return _userAngleUnit
        End Get
        Set(value As AngleUnit)
            _userAngleUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserAngleUnit() As Boolean
        Get
            Return (_userAngleUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user temperature unit
    ''' </summary>
    ''' <value>TemperatureUnit Application-</value>
    ''' <returns>TemperatureUnit Application-</returns>
    Public Property UserTemperatureUnit() As TemperatureUnit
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
    Public ReadOnly Property HasUserTemperatureUnit() As Boolean
        Get
            Return (_userTemperatureUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user time unit
    ''' </summary>
    ''' <value>TimeUnit Application-</value>
    ''' <returns>TimeUnit Application-</returns>
    Public Property UserTimeUnit() As TimeUnit
        Get
            If _userTimeUnit Is Nothing Then
                Return New TimeUnit(TimeUnitName.Unknown)
            Else
                Return _userTimeUnit
            End If
        End Get
        Set(value As TimeUnit)
            _userTimeUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserTimeUnit() As Boolean
        Get
            Return (_userTimeUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user power unit
    ''' </summary>
    ''' <value>PowerUnit Application-</value>
    ''' <returns>PowerUnit Application-</returns>
    Public Property UserPowerUnit() As PowerUnit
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
    Public ReadOnly Property HasUserPowerUnit() As Boolean
        Get
            Return (_userPowerUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user pressure unit
    ''' </summary>
    ''' <value>PressureUnit Application-</value>
    ''' <returns>PressureUnit Application-</returns>
    Public Property UserPressureUnit() As PressureUnit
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
    Public ReadOnly Property HasUserPressureUnit() As Boolean
        Get
            Return (_userPressureUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user sound pressure unit
    ''' </summary>
    ''' <value>SoundPressureUnit Application-</value>
    ''' <returns>SoundPressureUnit Application-</returns>
    Public Property UserSoundPressureUnit() As SoundPressureUnit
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
    Public ReadOnly Property HasUserSoundPressureUnit() As Boolean
        Get
            Return (_userSoundPressureUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user force unit
    ''' </summary>
    ''' <value>ForceUnit Application-</value>
    ''' <returns>ForceUnit Application-</returns>
    Public Property UserForceUnit() As ForceUnit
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
    Public ReadOnly Property HasUserForceUnit() As Boolean
        Get
            Return (_userForceUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user electric current unit
    ''' </summary>
    ''' <value>ElectricCurrentUnit Application-</value>
    ''' <returns>ElectricCurrentUnit application-</returns>
    Public Property UserElectricCurrentUnit() As ElectricCurrentUnit
        Get
            If _userElectricCurrentUnit Is Nothing Then
                Return New ElectricCurrentUnit(ElectricCurrentUnitName.Unknown)
            Else
                Return _userElectricCurrentUnit
            End If
        End Get
        Set(value As ElectricCurrentUnit)
            _userElectricCurrentUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserElectricCurrentUnit() As Boolean
        Get
            Return (_userElectricCurrentUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user linear velocity unit
    ''' </summary>
    ''' <value>LinearVelocityUnit Application-</value>
    ''' <returns>LinearVelocityUnit Application-</returns>
    Public Property UserLinearVelocityUnit() As LinearVelocityUnit
        Get
            If _userLinearVelocityUnit Is Nothing Then
                ' The compound user units fall back to an instance built by the parameterless
                ' constructor rather than one with an Unknown name.
                Return New LinearVelocityUnit()
            Else
                Return _userLinearVelocityUnit
            End If
        End Get
        Set(value As LinearVelocityUnit)
            _userLinearVelocityUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserLinearVelocityUnit() As Boolean
        Get
            Return (_userLinearVelocityUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user volumeric flowrate unit
    ''' </summary>
    ''' <value>VolumetricFlowrateUnit Application-</value>
    ''' <returns>VolumetricFlowrateUnit Application-</returns>
    Public Property UserVolumetricFlowRateUnit() As VolumetricFlowrateUnit
        Get
            If _userVolumetricFlowrateUnit Is Nothing Then
                Return New VolumetricFlowrateUnit()
            Else
                Return _userVolumetricFlowrateUnit
            End If
        End Get
        Set(value As VolumetricFlowrateUnit)
            _userVolumetricFlowrateUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserVolumetricFlowRateUnit() As Boolean
        Get
            Return (_userVolumetricFlowrateUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user thermal transmittance unit
    ''' </summary>
    ''' <value>ThermalTransmittanceUnit Application-</value>
    ''' <returns>ThermalTransmittanceUnit Application-</returns>
    Public Property UserThermalTransmittanceUnit() As ThermalTransmittanceUnit
        Get
            If _userThermalTransmittanceUnit Is Nothing Then
                Return New ThermalTransmittanceUnit()
            Else
                Return _userThermalTransmittanceUnit
            End If
        End Get
        Set(value As ThermalTransmittanceUnit)
            _userThermalTransmittanceUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserThermalTransmittanceUnit() As Boolean
        Get
            Return (_userThermalTransmittanceUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user monetary unit
    ''' </summary>
    ''' <value>MonetaryUnit Application-</value>
    ''' <returns>MonetaryUnit Application-</returns>
    Public Property UserMonetaryUnit() As MonetaryUnit
        Get
            If _userMonetaryUnit Is Nothing Then
                ' The monetary, voltage and frequency defaults also use the parameterless
                ' constructor.
                Return New MonetaryUnit()
            Else
                Return _userMonetaryUnit
            End If
        End Get
        Set(value As MonetaryUnit)
            _userMonetaryUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserMonetaryUnit() As Boolean
        Get
            Return (_userMonetaryUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user electric voltage unit
    ''' </summary>
    ''' <value>ElectricVoltageUnit Application-</value>
    ''' <returns>ElectricVoltageUnit Application-</returns>
    Public Property UserElectricVoltageUnit() As ElectricVoltageUnit
        Get
            If _userElectricVoltageUnit Is Nothing Then
                Return New ElectricVoltageUnit()
            Else
                Return _userElectricVoltageUnit
            End If
        End Get
        Set(value As ElectricVoltageUnit)
            _userElectricVoltageUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserElectricVoltageUnit() As Boolean
        Get
            Return (_userElectricVoltageUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current user frequency unit
    ''' </summary>
    ''' <value>FrequencyUnit Application-</value>
    ''' <returns>FrequencyUnit application-</returns>
    Public Property UserFrequencyUnit() As FrequencyUnit
        Get
            If _userFrequencyUnit Is Nothing Then
                Return New FrequencyUnit()
            Else
                Return _userFrequencyUnit
            End If
        End Get
        Set(value As FrequencyUnit)
            _userFrequencyUnit = value
        End Set
    End Property
    Public ReadOnly Property HasUserFrequencyUnit() As Boolean
        Get
            Return (_userFrequencyUnit IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Creates internal unit coversion matrix
    ''' </summary>
    ''' <remarks>The first key is the unit to convert from, the second the unit to convert to</remarks>
    Private Function CreateConversionFactors() As Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))
        ' Builds the three-level table that TryGetConversionFactor reads: UnitType, then source
        ' unit id, then target unit id, giving the number to multiply a source value by. Every row
        ' includes its own unit with factor 1.0. Each direction is stored as its own literal, so
        ' changing one factor means changing its counterpart in the opposite row as well.
        ' Temperature has no entry, since it is converted by formula.
        Dim result As New Dictionary(Of UnitType, Dictionary(Of Integer, Dictionary(Of Integer, Double)))
        ' mês holds the rows for the unit type being built and is replaced with a new dictionary
        ' before each type. filter is the row for one source unit. Each row is added to mês before
        ' it is filled, which works because mês stores the same dictionary object that filter
        ' refers to.
        Dim mês As Dictionary(Of Integer, Dictionary(Of Integer, Double))
        Dim filter As Dictionary(Of Integer, Double)

        ' count units, pieces
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(CountUnitName.Piece, filter)

        ' Count has only the identity factor, so pieces convert only to pieces.
        filter.Add(CountUnitName.Piece, 1.0)

        result.Add(UnitType.Count, mês)

        ' length
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Millimetre, filter)
        ' Example: 250 mm to inches is 250 × 0.0393700787401575 ≈ 9.8425.
        filter.Add(DimensionalUnitName.Millimetre, 1.0)
        filter.Add(DimensionalUnitName.Centimetre, 0.1)
        filter.Add(DimensionalUnitName.Metre, 0.001)
        filter.Add(DimensionalUnitName.Inch, 0.0393700787401575)
        filter.Add(DimensionalUnitName.Foot, 0.00328083989501312)
        filter.Add(DimensionalUnitName.Yard, 0.00109361329833771)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Centimetre, filter)
        filter.Add(DimensionalUnitName.Millimetre, 10.0)
        filter.Add(DimensionalUnitName.Centimetre, 1.0)
        filter.Add(DimensionalUnitName.Metre, 0.01)
        filter.Add(DimensionalUnitName.Inch, 0.393700787401575)
        filter.Add(DimensionalUnitName.Foot, 0.0328083989501312)
        filter.Add(DimensionalUnitName.Yard, 0.0109361329833771)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Metre, filter)
        filter.Add(DimensionalUnitName.Millimetre, 1000.0)
        filter.Add(DimensionalUnitName.Centimetre, 100.0)
        filter.Add(DimensionalUnitName.Metre, 1.0)
        filter.Add(DimensionalUnitName.Inch, 39.3700787401575)
        filter.Add(DimensionalUnitName.Foot, 3.28083989501312)
        filter.Add(DimensionalUnitName.Yard, 1.09361329833771)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Inch, filter)
        ' The imperial rows follow from 25.4 mm to the inch: the foot row is 12 times that (304.8)
        ' and the yard row 36 times (914.4).
        filter.Add(DimensionalUnitName.Millimetre, 25.4)
        filter.Add(DimensionalUnitName.Centimetre, 2.54)
        filter.Add(DimensionalUnitName.Metre, 0.0254)
        filter.Add(DimensionalUnitName.Inch, 1.0)
        filter.Add(DimensionalUnitName.Foot, 0.0833333333333333)
        filter.Add(DimensionalUnitName.Yard, 0.0277777777777778)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Foot, filter)
        filter.Add(DimensionalUnitName.Millimetre, 304.8)
        filter.Add(DimensionalUnitName.Centimetre, 30.48)
        filter.Add(DimensionalUnitName.Metre, 0.3048)
        filter.Add(DimensionalUnitName.Inch, 12.0)
        filter.Add(DimensionalUnitName.Foot, 1.0)
        filter.Add(DimensionalUnitName.Yard, 0.333333333333333)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Yard, filter)
        filter.Add(DimensionalUnitName.Millimetre, 914.4)
        filter.Add(DimensionalUnitName.Centimetre, 91.44)
        filter.Add(DimensionalUnitName.Metre, 0.9144)
        filter.Add(DimensionalUnitName.Inch, 36.0)
        filter.Add(DimensionalUnitName.Foot, 3.0)
        filter.Add(DimensionalUnitName.Yard, 1.0)
        ' The length rows are registered under UnitType.Length only after all six are filled.
        result.Add(UnitType.Length, mês)

        ' area
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Millimetre, filter)
        ' Area factors are the squares of the length factors under the same keys. For example,
        ' Metre to Millimetre is 1000² = 1000000 and Foot to Inch is 12² = 144.
        filter.Add(DimensionalUnitName.Millimetre, 1.0)
        filter.Add(DimensionalUnitName.Centimetre, 0.01)
        filter.Add(DimensionalUnitName.Metre, 0.000001)
        filter.Add(DimensionalUnitName.Inch, 0.0015500031000062)
        filter.Add(DimensionalUnitName.Foot, 0.0000107639104167097)
        filter.Add(DimensionalUnitName.Yard, 0.00000119599004630108)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Centimetre, filter)
        filter.Add(DimensionalUnitName.Millimetre, 100.0)
        filter.Add(DimensionalUnitName.Centimetre, 1.0)
        filter.Add(DimensionalUnitName.Metre, 0.0001)
        filter.Add(DimensionalUnitName.Inch, 0.15500031000062)
        filter.Add(DimensionalUnitName.Foot, 0.00107639104167097)
        filter.Add(DimensionalUnitName.Yard, 0.000119599004630108)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Metre, filter)
        filter.Add(DimensionalUnitName.Millimetre, 1000000.0)
        filter.Add(DimensionalUnitName.Centimetre, 10000.0)
        filter.Add(DimensionalUnitName.Metre, 1.0)
        filter.Add(DimensionalUnitName.Inch, 1550.0031000062)
        filter.Add(DimensionalUnitName.Foot, 10.7639104167097)
        filter.Add(DimensionalUnitName.Yard, 1.19599004630108)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Inch, filter)
        filter.Add(DimensionalUnitName.Millimetre, 645.16)
        filter.Add(DimensionalUnitName.Centimetre, 6.4516)
        filter.Add(DimensionalUnitName.Metre, 0.00064516)
        filter.Add(DimensionalUnitName.Inch, 1.0)
        filter.Add(DimensionalUnitName.Foot, 0.00694444444444444)
        filter.Add(DimensionalUnitName.Yard, 0.000771604938271605)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Foot, filter)
        filter.Add(DimensionalUnitName.Millimetre, 92903.04)
        filter.Add(DimensionalUnitName.Centimetre, 929.0304)
        filter.Add(DimensionalUnitName.Metre, 0.09290304)
        filter.Add(DimensionalUnitName.Inch, 144.0)
        filter.Add(DimensionalUnitName.Foot, 1.0)
        filter.Add(DimensionalUnitName.Yard, 0.111111111111111)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Yard, filter)
        filter.Add(DimensionalUnitName.Millimetre, 836127.36)
        filter.Add(DimensionalUnitName.Centimetre, 8361.2736)
        filter.Add(DimensionalUnitName.Metre, 0.83612736)
        filter.Add(DimensionalUnitName.Inch, 1296.0)
        filter.Add(DimensionalUnitName.Foot, 9.0)
        filter.Add(DimensionalUnitName.Yard, 1.0)

        result.Add(UnitType.Area, mês)

        ' volume
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Millimetre, filter)
        ' Volume factors are the cubes. For example, Metre to Millimetre is 1000³ = 1000000000 and
        ' Yard to Foot is 3³ = 27.
        filter.Add(DimensionalUnitName.Millimetre, 1.0)
        filter.Add(DimensionalUnitName.Centimetre, 0.001)
        filter.Add(DimensionalUnitName.Metre, 0.000000001)
        filter.Add(DimensionalUnitName.Inch, 0.0000610237440947323)
        filter.Add(DimensionalUnitName.Foot, 0.0000000353146667214886)
        filter.Add(DimensionalUnitName.Yard, 0.00000000130795061931439)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Centimetre, filter)
        filter.Add(DimensionalUnitName.Millimetre, 1000.0)
        filter.Add(DimensionalUnitName.Centimetre, 1.0)
        filter.Add(DimensionalUnitName.Metre, 0.000001)
        filter.Add(DimensionalUnitName.Inch, 0.0610237440947323)
        filter.Add(DimensionalUnitName.Foot, 0.0000353146667214886)
        filter.Add(DimensionalUnitName.Yard, 0.00000130795061931439)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Metre, filter)
        filter.Add(DimensionalUnitName.Millimetre, 1000000000.0)
        filter.Add(DimensionalUnitName.Centimetre, 1000000.0)
        filter.Add(DimensionalUnitName.Metre, 1.0)
        filter.Add(DimensionalUnitName.Inch, 61023.7440947323)
        filter.Add(DimensionalUnitName.Foot, 35.3146667214886)
        filter.Add(DimensionalUnitName.Yard, 1.30795061931439)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Inch, filter)
        filter.Add(DimensionalUnitName.Millimetre, 16387.064)
        filter.Add(DimensionalUnitName.Centimetre, 16.387064)
        filter.Add(DimensionalUnitName.Metre, 0.000016387064)
        filter.Add(DimensionalUnitName.Inch, 1.0)
        filter.Add(DimensionalUnitName.Foot, 0.000578703703703704)
        filter.Add(DimensionalUnitName.Yard, 0.0000214334705075446)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Foot, filter)
        filter.Add(DimensionalUnitName.Millimetre, 28316846.592)
        filter.Add(DimensionalUnitName.Centimetre, 28316.846592)
        filter.Add(DimensionalUnitName.Metre, 0.028316846592)
        filter.Add(DimensionalUnitName.Inch, 1728.0)
        filter.Add(DimensionalUnitName.Foot, 1.0)
        filter.Add(DimensionalUnitName.Yard, 0.037037037037037)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(DimensionalUnitName.Yard, filter)
        filter.Add(DimensionalUnitName.Millimetre, 764554857.984)
        filter.Add(DimensionalUnitName.Centimetre, 764554.857984)
        filter.Add(DimensionalUnitName.Metre, 0.764554857984)
        filter.Add(DimensionalUnitName.Inch, 46656.0)
        filter.Add(DimensionalUnitName.Foot, 27.0)
        filter.Add(DimensionalUnitName.Yard, 1.0)
        result.Add(UnitType.Volume, mês)

        ' mass
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(MassUnitName.Gram, filter)
        ' Example: 1000 g to kg gives 1000 × 0.001 = 1, and 2 lb to kg gives 2 × 0.45359237 =
        ' 0.90718474.
        filter.Add(MassUnitName.Gram, 1.0)
        filter.Add(MassUnitName.Kilogram, 0.001)
        filter.Add(MassUnitName.MetricTon, 0.000001)
        filter.Add(MassUnitName.DryOunce, 0.035273962105112)
        filter.Add(MassUnitName.Pound, 0.00220462262184878)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(MassUnitName.Kilogram, filter)
        filter.Add(MassUnitName.Gram, 1000.0)
        filter.Add(MassUnitName.Kilogram, 1.0)
        filter.Add(MassUnitName.MetricTon, 0.001)
        filter.Add(MassUnitName.DryOunce, 35.273962105112)
        filter.Add(MassUnitName.Pound, 2.20462262184878)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(MassUnitName.MetricTon, filter)
        filter.Add(MassUnitName.Gram, 1000000.0)
        filter.Add(MassUnitName.Kilogram, 1000.0)
        filter.Add(MassUnitName.MetricTon, 1.0)
        filter.Add(MassUnitName.DryOunce, 35273.962105112)
        filter.Add(MassUnitName.Pound, 2204.62262184878)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(MassUnitName.DryOunce, filter)
        filter.Add(MassUnitName.Gram, 28.349523)
        filter.Add(MassUnitName.Kilogram, 0.028349523)
        filter.Add(MassUnitName.MetricTon, 0.000028349523)
        filter.Add(MassUnitName.DryOunce, 1.0)
        filter.Add(MassUnitName.Pound, 0.0624999997244222)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(MassUnitName.Pound, filter)
        filter.Add(MassUnitName.Gram, 453.59237)
        filter.Add(MassUnitName.Kilogram, 0.45359237)
        filter.Add(MassUnitName.MetricTon, 0.00045359237)
        filter.Add(MassUnitName.DryOunce, 16.0000000705479)
        filter.Add(MassUnitName.Pound, 1.0)

        result.Add(UnitType.Mass, mês)

        ' angle
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(AngleUnitName.Degree, filter)
        filter.Add(AngleUnitName.Degree, 1.0)
        ' Degree to Radian and Radian to Degree are separate literals. For example, 90 deg gives
        ' 90 × 0.0174532925239284 ≈ 1.5708 rad.
        filter.Add(AngleUnitName.Radian, 0.0174532925239284)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(AngleUnitName.Radian, filter)
        filter.Add(AngleUnitName.Degree, 57.2957795)
        filter.Add(AngleUnitName.Radian, 1.0)

        result.Add(UnitType.Angle, mês)

        ' time
        ' seconds, minute, hour, day, week, month and year
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Second, filter)
        filter.Add(TimeUnitName.Second, 1.0)
        ' Factors from a smaller to a larger unit are written as 1.0 divided by the number of
        ' source units in one target unit. For example, 1/3600 turns 7200 s into 2 h.
        filter.Add(TimeUnitName.Minute, 1.0 / 60.0)
        filter.Add(TimeUnitName.Hour, 1.0 / 3600.0)
        filter.Add(TimeUnitName.Day, 1.0 / 86400.0)
        filter.Add(TimeUnitName.Week, 1.0 / 604800.0)
        ' A month is a twelfth of the year: 31556925.9936 / 12 = 2629743.8328 seconds, where the
        ' year is 365.242199 days of 86400 s each.
        filter.Add(TimeUnitName.Month, 1.0 / 2629743.8328)
        filter.Add(TimeUnitName.Year, 1.0 / 31556925.9936)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Minute, filter)
        filter.Add(TimeUnitName.Second, 60.0)
        filter.Add(TimeUnitName.Minute, 1.0)
        filter.Add(TimeUnitName.Hour, 1.0 / 60.0)
        filter.Add(TimeUnitName.Day, 1.0 / 1440.0)
        filter.Add(TimeUnitName.Week, 1.0 / 10080.0)
        filter.Add(TimeUnitName.Month, 1.0 / 43829.06388)
        filter.Add(TimeUnitName.Year, 1.0 / 525948.76656)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Hour, filter)
        filter.Add(TimeUnitName.Second, 3600.0)
        filter.Add(TimeUnitName.Minute, 60.0)
        filter.Add(TimeUnitName.Hour, 1.0)
        filter.Add(TimeUnitName.Day, 1.0 / 24.0)
        filter.Add(TimeUnitName.Week, 1.0 / 168.0)
        filter.Add(TimeUnitName.Month, 1.0 / 730.484398)
        filter.Add(TimeUnitName.Year, 1.0 / 8765.812776)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Day, filter)
        filter.Add(TimeUnitName.Second, 86400.0)
        filter.Add(TimeUnitName.Minute, 1440.0)
        filter.Add(TimeUnitName.Hour, 24.0)
        filter.Add(TimeUnitName.Day, 1.0)
        filter.Add(TimeUnitName.Week, 1.0 / 7.0)
        ' Day to month is 12 / 365.242199, twelve months per 365.242199 days, which agrees with
        ' the month length used in the rows above.
        filter.Add(TimeUnitName.Month, 12.0 / 365.242199)
        filter.Add(TimeUnitName.Year, 1.0 / 365.242199)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Week, filter)
        filter.Add(TimeUnitName.Second, 604800.0)
        filter.Add(TimeUnitName.Minute, 10080.0)
        filter.Add(TimeUnitName.Hour, 168.0)
        filter.Add(TimeUnitName.Day, 7.0)
        filter.Add(TimeUnitName.Week, 1.0)
        filter.Add(TimeUnitName.Month, 0.229984378119463)
        filter.Add(TimeUnitName.Year, 0.0191653648432885)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Month, filter)
        filter.Add(TimeUnitName.Second, 2629743.8328)
        filter.Add(TimeUnitName.Minute, 43829.06388)
        filter.Add(TimeUnitName.Hour, 730.484398)
        filter.Add(TimeUnitName.Day, 30.4368499166667)
        filter.Add(TimeUnitName.Week, 4.34812141666667)
        filter.Add(TimeUnitName.Month, 1.0)
        filter.Add(TimeUnitName.Year, 1.0 / 12.0)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(TimeUnitName.Year, filter)
        filter.Add(TimeUnitName.Second, 31556925.9936)
        filter.Add(TimeUnitName.Minute, 525948.76656)
        filter.Add(TimeUnitName.Hour, 8765.812776)
        filter.Add(TimeUnitName.Day, 365.242199)
        filter.Add(TimeUnitName.Week, 52.177457)
        filter.Add(TimeUnitName.Month, 12.0)
        filter.Add(TimeUnitName.Year, 1.0)

        result.Add(UnitType.Time, mês)

        'power
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(PowerUnitName.Watt, filter)
        filter.Add(PowerUnitName.Watt, 1.0)
        filter.Add(PowerUnitName.KiloWatt, 0.001)
        filter.Add(PowerUnitName.MegaWatt, 0.000001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(PowerUnitName.KiloWatt, filter)
        filter.Add(PowerUnitName.Watt, 1000.0)
        filter.Add(PowerUnitName.KiloWatt, 1.0)
        filter.Add(PowerUnitName.MegaWatt, 0.001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(PowerUnitName.MegaWatt, filter)
        filter.Add(PowerUnitName.Watt, 1000000.0)
        filter.Add(PowerUnitName.KiloWatt, 1000.0)
        filter.Add(PowerUnitName.MegaWatt, 1.0)

        result.Add(UnitType.Power, mês)

        'electric current
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(ElectricCurrentUnitName.Ampere, filter)
        filter.Add(ElectricCurrentUnitName.Ampere, 1.0)
        ' Ampere to MilliAmpere is 1000, so 0.5 A gives 500 mA.
        filter.Add(ElectricCurrentUnitName.MilliAmpere, 1000.0)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(ElectricCurrentUnitName.MilliAmpere, filter)
        filter.Add(ElectricCurrentUnitName.Ampere, 0.001)
        filter.Add(ElectricCurrentUnitName.MilliAmpere, 1.0)

        result.Add(UnitType.ElectricCurrent, mês)

        ' force
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(ForceUnitName.Newton, filter)
        filter.Add(ForceUnitName.Newton, 1.0)
        ' Newton to KiloNewton is 0.001, so 2500 N gives 2.5 kN.
        filter.Add(ForceUnitName.KiloNewton, 0.001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(ForceUnitName.KiloNewton, filter)
        filter.Add(ForceUnitName.Newton, 1000.0)
        filter.Add(ForceUnitName.KiloNewton, 1.0)
        result.Add(UnitType.Force, mês)

        ' pressure
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(PressureUnitName.Pascal, filter)
        filter.Add(PressureUnitName.Pascal, 1.0)
        filter.Add(PressureUnitName.KiloPascal, 0.001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(PressureUnitName.KiloPascal, filter)
        filter.Add(PressureUnitName.Pascal, 1000.0)
        filter.Add(PressureUnitName.KiloPascal, 1.0)
        result.Add(UnitType.Pressure, mês)

        ' sound pressure
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(SoundPressureUnitName.Pascal, filter)
        ' Sound pressure has only the Pascal identity, so only same-unit lookups find a factor.
        filter.Add(SoundPressureUnitName.Pascal, 1.0)
        result.Add(UnitType.SoundPressure, mês)

        ' frequency
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(FrequencyUnitName.Hertz, filter)
        ' The four frequency units step by 1000 each. Example: 2.4 GHz to MHz gives 2.4 × 1000 =
        ' 2400.
        filter.Add(FrequencyUnitName.Hertz, 1.0)
        filter.Add(FrequencyUnitName.KiloHertz, 0.001)
        filter.Add(FrequencyUnitName.MegaHertz, 0.000001)
        filter.Add(FrequencyUnitName.GigaHertz, 0.000000001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(FrequencyUnitName.KiloHertz, filter)
        filter.Add(FrequencyUnitName.Hertz, 1000.0)
        filter.Add(FrequencyUnitName.KiloHertz, 1.0)
        filter.Add(FrequencyUnitName.MegaHertz, 0.001)
        filter.Add(FrequencyUnitName.GigaHertz, 0.000001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(FrequencyUnitName.MegaHertz, filter)
        filter.Add(FrequencyUnitName.Hertz, 1000000.0)
        filter.Add(FrequencyUnitName.KiloHertz, 1000.0)
        filter.Add(FrequencyUnitName.MegaHertz, 1.0)
        filter.Add(FrequencyUnitName.GigaHertz, 0.001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(FrequencyUnitName.GigaHertz, filter)
        filter.Add(FrequencyUnitName.Hertz, 1000000000.0)
        filter.Add(FrequencyUnitName.KiloHertz, 1000000.0)
        filter.Add(FrequencyUnitName.MegaHertz, 1000.0)
        filter.Add(FrequencyUnitName.GigaHertz, 1.0)
        result.Add(UnitType.Frequency, mês)

        ' electric voltage
        mês = New Dictionary(Of Integer, Dictionary(Of Integer, Double))
        filter = New Dictionary(Of Integer, Double)
        mês.Add(ElectricVoltageUnitName.Volt, filter)
        filter.Add(ElectricVoltageUnitName.Volt, 1.0)
        ' Volt to KiloVolt is 0.001, so 400 V gives 0.4 kV.
        filter.Add(ElectricVoltageUnitName.KiloVolt, 0.001)

        filter = New Dictionary(Of Integer, Double)
        mês.Add(ElectricVoltageUnitName.KiloVolt, filter)
        filter.Add(ElectricVoltageUnitName.Volt, 1000.0)
        filter.Add(ElectricVoltageUnitName.KiloVolt, 1.0)
        result.Add(UnitType.ElectricVoltage, mês)

        Return result
    End Function

End Class
End Namespace
