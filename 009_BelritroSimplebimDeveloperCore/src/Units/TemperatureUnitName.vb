Namespace Units
''' <summary>
''' The possible units that can be used when expressing temperature
''' </summary>
''' <remarks></remarks>
Public Enum TemperatureUnitName
    ''' <summary>
    ''' Unknown temperature unit name
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' The SI unit of temperature
    ''' </summary>
    ''' <remarks></remarks>
    Kelvin

    ''' <summary>
    ''' Same step as the Kelvin, such that 0 Kelvin equals -273.15 Celsius
    ''' </summary>
    ''' <remarks></remarks>
    Celcius

    ''' <summary>
    ''' 5/9th of the Kelvin, such that 0 Kelvin equals -459.67 Fahrenheit
    ''' </summary>
    ''' <remarks></remarks>
    Farenheit
End Enum
End Namespace
