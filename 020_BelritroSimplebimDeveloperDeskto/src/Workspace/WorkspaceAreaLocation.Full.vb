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

    ' The docking areas of the frame (part 021) by the names its palette broker uses
    LeftArea = Left
    RightArea = Right
    BottomArea = Bottom
    OuterLeft = Left
    OuterRight = Right
    OuterTop = Top
    ' The nested area inside the left one
    LeftSubArea = 8
  End Enum
End Namespace
