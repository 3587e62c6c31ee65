' Three drag-and-drop modes; their values follow declaration order from zero.
Namespace Geometry3D

    Public Enum DragAndDropMode

        Objects
        Data
        Tooltip

    End Enum

End Namespace
