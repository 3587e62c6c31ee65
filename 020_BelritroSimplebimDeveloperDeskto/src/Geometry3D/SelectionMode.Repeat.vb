' Selection states where OFF is 0 and is therefore the value of an unset variable.
Namespace Geometry3D
Public Enum SelectionMode
    OFF
    SELECTOBJECTS
    ISOLATEOBJECTS
    REVEALOBJECTS
End Enum
End Namespace
