Namespace Units
''' <summary>
''' Define all standard units in simplebim
''' </summary>
Public Class UnitSymbols

#Region "Constants"
    ''' <summary>
    ''' Unknown unit name
    ''' </summary>
    Public Const Unknown As String = "???"

    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const Piece As String = "pcs"
    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const Metre As String = "m"
    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const CentiMetre As String = "cm"
    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const MilliMetre As String = "mm"
    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const Inch As String = "in"
    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const Foot As String = "ft"
    ''' <summary>
    ''' Units for length conversion - normal framere instance
    ''' </summary>
    Public Const Yard As String = "yd"

    ''' <summary>
    ''' Units for area conversion - normal framere instance
    ''' </summary>
    Public Const Square_Metre As String = "m2"
    ''' <summary>
    ''' Units for area conversion - normal framere instance
    ''' </summary>
    Public Const Square_CentiMetre As String = "cm2"
    ''' <summary>
    ''' Units for area conversion - normal framere instance
    ''' </summary>
    Public Const Square_MilliMetre As String = "mm2"
    ''' <summary>
    ''' Units for area conversion - normal framere instance
    ''' </summary>
    Public Const Square_Inch As String = "sq in"
    ''' <summary>
    ''' Units for area conversion - normal framere instance
    ''' </summary>
    Public Const Square_Foot As String = "sq ft"
    ''' <summary>
    ''' Units for area conversion - normal framere instance
    ''' </summary>
    Public Const Square_Yard As String = "sq yd"

    ''' <summary>
    ''' Units for volume conversion - normal framework instance
    ''' </summary>
    Public Const Cubic_Metre As String = "m3"
    ''' <summary>
    ''' Units for volume conversion - normal framework instance
    ''' </summary>
    Public Const Cubic_CentiMetre As String = "cm3"
    ''' <summary>
    ''' Units for volume conversion - normal framework instance
    ''' </summary>
    Public Const Cubic_MilliMetre As String = "mm3"
    ''' <summary>
    ''' Units for volume conversion - normal framework instance
    ''' </summary>
    Public Const Cubic_Inch As String = "cu in"
    ''' <summary>
    ''' Units for volume conversion - normal framework instance
    ''' </summary>
    Public Const Cubic_Foot As String = "cu ft"
    ''' <summary>
    ''' Units for volume conversion - normal framework instance
    ''' </summary>
    Public Const Cubic_Yard As String = "cu yd"

    ''' <summary>
    ''' Weight in grams
    ''' </summary>
    ''' <remarks>
    ''' Base unit for weight units
    ''' </remarks>
    Public Const Gram As String = "g"
    ''' <summary>
    ''' 1000 grams
    ''' </summary>
    ''' <remarks>
    ''' Normal weight unit
    ''' </remarks>
    Public Const Kilogram As String = "kg"
    ''' <summary>
    ''' 1000 kilograms
    ''' </summary>
    ''' <remarks>
    ''' Big weight unit
    ''' </remarks>
    Public Const MetricTon As String = "ton"
    ''' <summary>
    ''' 28,3495231 grams
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Const DryOunce As String = "oz"
    ''' <summary>
    ''' 16 ounch
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Const Pound As String = "lbs"

    ''' <summary>
    ''' Temperature in Kelvin
    ''' </summary>
    Public Const Kelvin As String = "K"
    ''' <summary>
    ''' Temperature in Celcius
    ''' </summary>
    Public Const Celcius As String = "C"
    ''' <summary>
    ''' Temperature in Farenheit
    ''' </summary>
    Public Const Farenheit As String = "F"

    ''' <summary>
    ''' Second
    ''' </summary>
    Public Const Second As String = "sec"
    ''' <summary>
    ''' 60 Seconds
    ''' </summary>
    Public Const Minute As String = "min"
    ''' <summary>
    ''' 60 Minutes
    ''' </summary>
    Public Const Hour As String = "h"
    ''' <summary>
    ''' 24 hours
    ''' </summary>
    Public Const Day As String = "d"
    ''' <summary>
    ''' 7 days
    ''' </summary>
    Public Const Week As String = "wk"
    ''' <summary>
    ''' 30 days
    ''' </summary>
    Public Const Month As String = "mon"
    ''' <summary>
    ''' 365 days
    ''' </summary>
    Public Const Year As String = "yr"

    ''' <summary>
    ''' Rotaion unit - Degree
    ''' </summary>
    Public Const Degree As String = "Deg"
    ''' <summary>
    ''' Rotaion unit - Radian
    ''' </summary>
    Public Const Radian As String = "Rad"

    ''' <summary>
    ''' Power unit - Watt
    ''' </summary>
    Public Const Watt As String = "W"
    ''' <summary>
    ''' Power unit - Kilo watt
    ''' </summary>
    Public Const KiloWatt As String = "KW"

    ''' <summary>
    ''' Mega watt
    ''' </summary>
    Public Const MegaWatt As String = "MW"

    ''' <summary>
    ''' Pressure unit - Pa
    ''' </summary>
    Public Const Pascal As String = "Pa"

    ''' <summary>
    ''' Pressure unit - KPa
    ''' </summary>
    Public Const KiloPascal As String = "kPa"


    ''' <summary>
    ''' Electircity unit - Ampere
    ''' </summary>
    Public Const Ampere As String = "A"

    ''' <summary>
    ''' Electircity unit - mA
    ''' </summary>
    Public Const MilliAmpere As String = "mA"

    ''' <summary>
    ''' Newton
    ''' </summary>
    Public Const Newton As String = "N"

    ''' <summary>
    ''' KiloNewton (1.000 N)
    ''' </summary>
    Public Const KiloNewton As String = "kN"

    ''' <summary>
    ''' 1 cycle per sec
    ''' </summary>
    Public Const Hertz As String = "Hz"

    ''' <summary>
    ''' 1.000 cycles per sec
    ''' </summary>
    Public Const KiloHertz As String = "KHz"
    ''' <summary>
    ''' 1.000.000 cycles per sec
    ''' </summary>
    Public Const MegaHertz As String = "MHz"
    ''' <summary>
    ''' 1.000.000.000 cycles per sec
    ''' </summary>
    Public Const GigaHertz As String = "GHz"
    ''' <summary>
    ''' Volt
    ''' </summary>
    Public Const Volt As String = "V"
    ''' <summary>
    ''' 1.000 Volt
    ''' </summary>
    Public Const KiloVolt As String = "kV"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' A private constructor keeps the class from being created. It only holds symbol constants.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region

End Class
End Namespace
