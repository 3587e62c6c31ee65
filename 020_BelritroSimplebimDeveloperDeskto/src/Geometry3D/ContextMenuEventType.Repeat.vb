' Values number from zero in declaration order, so ShowAll is 0 and ZoomSelected is 9.
Namespace Geometry3D
Public Enum ContextMenuEventType
    ShowAll
    HideSelected
    IsolateSelected
    Rewind
    Forward
    FitAll
    Close
    SelectAll
    Expand
    ZoomSelected
End Enum
End Namespace
