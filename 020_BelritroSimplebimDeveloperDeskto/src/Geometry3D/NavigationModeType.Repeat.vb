' Navigation modes take implicit values FixedUP 0, Free 1 and Fly 2, so FixedUP is the default.
Namespace Geometry3D
Public Enum NavigationModeType
    FixedUP
    Free
    Fly
End Enum
End Namespace
