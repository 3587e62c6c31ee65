Namespace Workspace

    ''' <summary>
    ''' Enumerates direction of workspace areas.
    ''' <remarks>
    ''' Types correspond to how workspace areas are layouted.
    ''' </remarks>
    ''' </summary>
    Public Enum WorkspaceLayoutDirection

        ''' <summary>
        ''' Undefined = 0 doubles as the default of an unassigned variable, so a direction that was
        ''' never set reads as Undefined.
        ''' </summary>
        Undefined = 0                               ' generally WorkspaceLayoutDirection is not defined

        Horizontal = 1                              ' is set when it is horizontal layoutdirection

        Vertical = 2                                ' is set when it is vertical layoutdirection

        Stacked = 3                                 ' is set when it is stacked layoutdirection

    End Enum
End Namespace
