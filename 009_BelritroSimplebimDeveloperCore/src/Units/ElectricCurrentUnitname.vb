Namespace Units
    ''' <summary>
    ''' The supported electric current names
    ''' </summary>
    ''' <remarks></remarks>
Public Enum ElectricCurrentUnitName
    ''' <summary>
    ''' Unknown electric current unit name.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' The standard SI unit of electric current.
    ''' </summary>
    Ampere = 1
    ''' <summary>
    ''' The 1000th part of the Ampere.
    ''' </summary>
    MilliAmpere = 2
End Enum
End Namespace
