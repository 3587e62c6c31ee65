Namespace Units
''' <summary>
''' The supported electric voltage names
''' </summary>
''' <remarks></remarks>
Public Enum ElectricVoltageUnitName
    ''' <summary>
    ''' Unknown electric voltage unit name.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' The standard SI unit of electric voltage.
    ''' </summary>
    Volt = 1
    ''' <summary>
    ''' The 1000 multiple of the Volt.
    ''' </summary>
    KiloVolt = 2
End Enum
End Namespace
