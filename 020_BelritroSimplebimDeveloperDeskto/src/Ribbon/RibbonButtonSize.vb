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

        Standard = Small  ' the normal (not large) size, as parts 021 and 023 name it

    End Enum

End Namespace
