Namespace Units
''' <summary>
''' The names of supported power units
''' </summary>
''' <remarks></remarks>
Public Enum PowerUnitName
    ''' <summary>
    ''' Unknown power unit name
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' The SI unit of power.
    ''' </summary>
    ''' <remarks></remarks>
    Watt

    ''' <summary>
    ''' 1000 watts.
    ''' </summary>
    ''' <remarks></remarks>
    KiloWatt

    ''' <summary>
    ''' 1000000 watts.
    ''' </summary>
    ''' <remarks></remarks>
    MegaWatt
End Enum
End Namespace
