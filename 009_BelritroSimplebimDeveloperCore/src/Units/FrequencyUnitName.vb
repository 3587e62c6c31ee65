Namespace Units
''' <summary>
''' The supported frequency unit names.
''' </summary>
''' <remarks></remarks>
Public Enum FrequencyUnitName
    ''' <summary>
    ''' Unknown frequency unit name.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' The standard SI unit of frequency.
    ''' </summary>
    Hertz = 1
    ''' <summary>
    ''' The 1000 multiple of the Hertz.
    ''' </summary>
    KiloHertz = 2
    ''' <summary>
    ''' The 10^6 multiple of the Hertz.
    ''' </summary>
    MegaHertz = 3
    ''' <summary>
    ''' The 10^9 multiple of the Hertz.
    ''' </summary>
    GigaHertz = 4
End Enum
End Namespace
