Namespace Ribbon
''' <summary>Enumeration of possible directions within a ribbon group.</summary>
Public Enum RibbonGroupLayoutDirection

    ''' <summary>
    ''' Starts at 1, so a zero value matches no direction.
    ''' </summary>
    Vertical = 1
    Horizontal = 2

End Enum
End Namespace
