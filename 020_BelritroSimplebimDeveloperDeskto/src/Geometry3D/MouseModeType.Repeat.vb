Namespace Geometry3D
''' <summary>
''' Belritro is 0 and the default; later schemes number in declaration order.
''' </summary>
Public Enum MouseModeType
    Belritro
    ArhciCAD
    Tekla
    Revit
    Navisworks
End Enum
End Namespace
