Namespace Workspace
  Public Enum WorkspaceAreaLocation As Integer
    ''' <summary>
    ''' Zero is the value an unassigned field of this enum holds.
    ''' </summary>
    Undefined = 0

    Middle = 1

    Left = 2
    Right = 3
    Top = 4
    Bottom = 5

    Horizontal = 6
    Vertical = 7
  End Enum
End Namespace
