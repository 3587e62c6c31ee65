Namespace Geometry3D
    ''' <summary>
    ''' Values are implicit: Simplebim is 0 and Viewer is 1. Reordering the members swaps them.
    ''' </summary>
    Public Enum MouseModeType
        Simplebim
        Viewer
    End Enum
End Namespace
