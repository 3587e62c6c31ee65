Namespace Units
''' <summary>
''' The supported sound pressure names
''' </summary>
''' <remarks></remarks>
Public Enum SoundPressureUnitName
    ''' <summary>
    ''' Unknown sound pressure unit name
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0
    ''' <summary>
    ''' The standard SI unit of sound pressure.
    ''' </summary>
    Pascal = 1
End Enum
End Namespace
