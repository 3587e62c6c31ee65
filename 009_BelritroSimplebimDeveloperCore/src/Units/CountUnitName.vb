Namespace Units
    ''' <summary>
    ''' Supported count unit names
    ''' </summary>
    ''' <remarks></remarks>
Public Enum CountUnitName
    ''' <summary>
    ''' Unknown count
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' A single piece
    ''' </summary>
    ''' <remarks></remarks>
    Piece = 1
End Enum
End Namespace
