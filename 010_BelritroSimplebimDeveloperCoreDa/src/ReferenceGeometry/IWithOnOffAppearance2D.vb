' Adds a settable Appearance2DEnabled switch to the 2D appearance contract.
Namespace ReferenceGeometry
Public Interface IWithOnOffAppearance2D
    Inherits IWithAppearance2D
    Property Appearance2DEnabled As Boolean
End Interface
End Namespace
