Namespace Units

''' <summary>
''' Supported angle unit names
''' </summary>
''' <remarks></remarks>
Public Enum AngleUnitName
    ''' <summary>
    ''' Unknown angle unit name
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' 1/360th of a circle
    ''' </summary>
    ''' <remarks></remarks>
    Degree

    ''' <summary>
    ''' 1/(2π)th of a circle
    ''' </summary>
    ''' <remarks></remarks>
    Radian
End Enum
End Namespace
