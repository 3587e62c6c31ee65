' Navigation modes passed to setNavigationMode with the model box and radius, numbered 0 to 4.
Namespace Geometry3D
    Public Enum NavigationModeType
        FixedUP
        Free
        Fly
        Orbit
        Walk
    End Enum
End Namespace
