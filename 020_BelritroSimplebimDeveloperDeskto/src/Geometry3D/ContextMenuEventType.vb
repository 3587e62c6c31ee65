' Numbers the ten context-menu commands in Geometry3D with explicit fixed values, zero through
' nine.
Namespace Geometry3D
    Public Enum ContextMenuEventType
        ShowAll = 0
        HideSelected = 1
        IsolateSelected = 2
        Rewind = 3
        Forward = 4
        FitAll = 5
        Close = 6
        SelectAll = 7
        Expand = 8
        ZoomSelected = 9
    End Enum

End Namespace
