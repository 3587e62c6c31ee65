' Selection modes as Integer values 0 to 3; OFF is 0, so an unset SelectionMode reads as OFF.
Namespace Geometry3D
Public Enum SelectionMode As Integer
    OFF = 0

    SELECTOBJECTS = 1

    ISOLATEOBJECTS = 2

    REVEALOBJECTS = 3
End Enum
End Namespace
