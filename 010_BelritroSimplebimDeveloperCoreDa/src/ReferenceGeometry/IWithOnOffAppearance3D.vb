' Adds a settable Appearance3DEnabled switch to the 3D appearance contract.
Namespace ReferenceGeometry
Public Interface IWithOnOffAppearance3D
    Inherits IWithAppearance3D
    Property Appearance3DEnabled As Boolean
End Interface
End Namespace
