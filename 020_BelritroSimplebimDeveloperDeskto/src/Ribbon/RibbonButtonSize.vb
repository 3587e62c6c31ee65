Namespace Ribbon

    ''' <summary>
    ''' Enumerates ribbon button sizes.
    ''' </summary>
    Public Enum RibbonButtonSize

        ''' <summary>
        ''' Values start at 1, so an unassigned variable holds 0, which matches no member.
        ''' </summary>
        Small = 1

        Large = 2

    End Enum

End Namespace
