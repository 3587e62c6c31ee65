' Mouse modes given to setMouseMode on the renderer, numbered 0 to 7 implicitly.
Namespace Geometry3D
    Public Enum MouseModeType
        Simplebim
        Viewer
        [Default]
        Pan
        Drag
        [Select]
        Mode3D
        Projection
    End Enum
End Namespace
