Namespace Workspace

    ''' <summary>
    ''' Enumerator of workspace area locations.
    ''' <remarks>
    ''' Types correspond to locations of workspace areas.
    ''' </remarks>
    ''' </summary>
    Public Enum WorkspaceAreaLocation

        ''' <summary>
        ''' Undefined = 0 is also the default of an unassigned value, so a location that was never
        ''' set reads as Undefined.
        ''' </summary>
        Undefined = 0                  ' generally WorkspaceAreaType is not defined

        Left = 1                       ' is set when it is left

        Right = 2                      ' is set when it is right

        Top = 3                        ' is set when it is top

        Bottom = 4                     ' is set when it is bottom

        Floating = 5                   ' is set when it is a floating canvas

    End Enum

End Namespace
