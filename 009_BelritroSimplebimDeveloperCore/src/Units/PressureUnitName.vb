Option Explicit On
Namespace Units
    ''' <summary>
    ''' The supported pressure names.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum PressureUnitName
        ''' <summary>
        ''' Unknown pressure unit name.
        ''' </summary>
        Unknown = 0
        ''' <summary>
        ''' The standard SI unit of pressure.
        ''' </summary>
        Pascal = 1
        ''' <summary>
        ''' The 1000 multiple of the Pascal.
        ''' </summary>
        KiloPascal = 2
    End Enum
End Namespace
