Namespace Units
''' <summary>
''' The names of supported mass units
''' </summary>
''' <remarks></remarks>
Public Enum MassUnitName
    ''' <summary>
    ''' Unknown mass unit name
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' The SI unit of mass (1000 grams)
    ''' </summary>
    ''' <remarks></remarks>
    Kilogram

    ''' <summary>
    ''' 1000 kilograms
    ''' </summary>
    ''' <remarks></remarks>
    MetricTon

    ''' <summary>
    ''' 1/1000th of a kilogram
    ''' </summary>
    ''' <remarks></remarks>
    Gram

    ''' <summary>
    ''' 1/16th of a pound (avoirdupois) = 1/16*0.45359237 kg 
    ''' </summary>
    ''' <remarks></remarks>
    DryOunce

    ''' <summary>
    ''' 0.45359237 kg
    ''' </summary>
    ''' <remarks></remarks>
    Pound
End Enum
End Namespace
