' Three unnumbered modes, so Objects is 0, Data 1 and Tooltip 2.
Namespace Geometry3D
Public Enum DragAndDropMode
    Objects
    Data
    Tooltip
End Enum
End Namespace
