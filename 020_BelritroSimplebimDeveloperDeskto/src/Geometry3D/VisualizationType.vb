' Set, add and remove operations on selection or on isolation, numbered 0 to 6.
Namespace Geometry3D
Public Enum VisualizationType As Integer
    setSelection = 0

    addToSelection = 1

    removeFromSelection = 2

    setIsolation = 3

    addToIsolation = 4

    removeFromIsolation = 5

    doNothing = 6
End Enum
End Namespace
