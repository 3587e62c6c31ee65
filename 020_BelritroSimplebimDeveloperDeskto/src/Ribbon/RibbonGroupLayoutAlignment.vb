Namespace Ribbon

    ''' <summary>
    ''' Enumerates layout alignments for ribbon groups.
    ''' </summary>
    Public Enum RibbonGroupLayoutAlignment

        ''' <summary>
        ''' Numbering starts at 1. The 0 held by an unassigned variable is none of Near, Center or
        ''' Far.
        ''' </summary>
        Near = 1        ' typically left of the section

        Center = 2      ' typically centered across the section

        Far = 3         ' typically right of the section

        ' The same alignments for a vertically laid-out group, as part 021 names them
        Top = Near
        Middle = Center
        Bottom = Far

    End Enum

End Namespace
