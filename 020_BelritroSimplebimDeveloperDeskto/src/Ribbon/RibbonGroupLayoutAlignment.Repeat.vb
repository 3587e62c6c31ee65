Namespace Ribbon
''' <summary>Enumeration of possible element alignments within a ribbon group.</summary>
Public Enum RibbonGroupLayoutAlignment

    ''' <summary>
    ''' Starts at 1, so zero matches no alignment; Far is 3.
    ''' </summary>
    Near = 1
    Center = 2
    Far = 3

End Enum
End Namespace
