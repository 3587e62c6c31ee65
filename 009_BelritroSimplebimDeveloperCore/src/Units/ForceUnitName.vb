Namespace Units
''' <summary>
''' The supported force names
''' </summary>
''' <remarks></remarks>
Public Enum ForceUnitName
    ''' <summary>
    ''' Unknown force unit name.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' The standard SI unit of force.
    ''' </summary>
    Newton = 1
    ''' <summary>
    ''' The 1000 multiple of the Newton.
    ''' </summary>
    KiloNewton = 2
End Enum
End Namespace
