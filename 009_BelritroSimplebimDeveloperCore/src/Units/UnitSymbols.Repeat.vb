' Holds fixed abbreviation strings for units, grouped by quantity: length, area, volume, mass,
' temperature, time, angle, power, pressure, electric current and force. It also holds an unknown
' marker and a piece count. The class carries only constants and cannot be instantiated. Because
' these are Const values, callers get the strings copied in at compile time, so changing one
' requires rebuilding the code that uses it.
Namespace Units

    ''' <summary>
    ''' Container for Unit Symbols.
    ''' </summary>
    Public Class UnitSymbols

        ''' <summary>
        ''' Placeholder symbol for a unit that cannot be named.
        ''' </summary>
        Public Const Unknown As String = "???"
        Public Const Piece As String = "pcs"

#Region "Length Units"

        Public Const Metre As String = "m"
        Public Const CentiMetre As String = "cm"
        Public Const MilliMetre As String = "mm"
        Public Const Inch As String = "in"
        Public Const Foot As String = "ft"
        Public Const Yard As String = "yd"

#End Region

#Region "Area Units"
        Public Const Square_Metre As String = "m2"
        Public Const Square_CentiMetre As String = "cm2"
        Public Const Square_MilliMetre As String = "mm2"
        ''' <summary>
        ''' Imperial area symbols put a "sq" prefix before the length symbol, while the metric ones
        ''' append the digit 2 to it.
        ''' </summary>
        Public Const Square_Inch As String = "sq in"
        Public Const Square_Foot As String = "sq ft"
        Public Const Square_Yard As String = "sq yd"

#End Region

#Region "Volume Units"
        Public Const Cubic_Metre As String = "m3"
        Public Const Cubic_CentiMetre As String = "cm3"
        Public Const Cubic_MilliMetre As String = "mm3"
        ''' <summary>
        ''' Imperial volume symbols follow the same pattern with a "cu" prefix, matching the metric
        ''' digit 3 suffix.
        ''' </summary>
        Public Const Cubic_Inch As String = "cu in"
        Public Const Cubic_Foot As String = "cu ft"
        Public Const Cubic_Yard As String = "cu yd"

#End Region

#Region "Mass Units"

        Public Const Gram As String = "g"
        Public Const Kilogram As String = "kg"
        Public Const MetricTon As String = "ton"
        Public Const DryOunce As String = "oz"
        Public Const Pound As String = "lbs"

#End Region

#Region "Temperature Units"

        Public Const Kelvin As String = "K"
        Public Const Celcius As String = "C"
        Public Const Farenheit As String = "F"

#End Region

#Region "Time Units"

        ''' <summary>
        ''' TimeUnit takes its displayed symbols from resources, not from these constants.
        ''' </summary>
        Public Const Second As String = "sec"
        Public Const Minute As String = "min"
        Public Const Hour As String = "h"
        Public Const Day As String = "d"
        Public Const Week As String = "wk"
        Public Const Month As String = "mon"
        Public Const Year As String = "yr"

#End Region

#Region "Angle Units"

        Public Const Degree As String = "Deg"
        Public Const Radian As String = "Rad"

#End Region

#Region "Power Units"

        Public Const Watt As String = "W"
        Public Const KiloWatt As String = "KW"
        Public Const MegaWatt As String = "MW"

#End Region

#Region "Pressure Units"

        Public Const Pascal As String = "Pa"
        Public Const KiloPascal As String = "kPa"

#End Region

#Region "Electric Current Units"

        Public Const Ampere As String = "A"
        Public Const MilliAmpere As String = "mA"

#End Region

#Region "Force Units"

        Public Const Newton As String = "N"
        Public Const KiloNewton As String = "kN"

#End Region

        ''' <summary>
        ''' The private constructor stops code outside the class from creating instances.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class
End Namespace
