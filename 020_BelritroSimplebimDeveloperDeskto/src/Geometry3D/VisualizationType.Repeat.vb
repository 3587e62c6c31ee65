' Visualization actions numbered 0 to 6, where setSelection, not doNothing, is the zero default.
Namespace Geometry3D
Public Enum VisualizationType
    setSelection
    addToSelection
    removeFromSelection
    setIsolation
    addToIsolation
    removeFromIsolation
    doNothing
End Enum
End Namespace
