' Display styles where NotDefined is 0, so an unset variable reads as NotDefined.
Namespace Geometry3D
Public Enum RepresentationStyleType
    NotDefined
    Selection
    Ghost
    HedgeHog
    Reveal
End Enum
End Namespace
