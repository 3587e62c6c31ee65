Namespace Ribbon

    ''' <summary>
    ''' Enumerates layout directions for ribbon groups.
    ''' </summary>
    Public Enum RibbonGroupLayoutDirection

        ''' <summary>
        ''' Starts at 1, so the default value 0 matches neither direction.
        ''' </summary>
        Vertical = 1

        Horizontal = 2

    End Enum

End Namespace
