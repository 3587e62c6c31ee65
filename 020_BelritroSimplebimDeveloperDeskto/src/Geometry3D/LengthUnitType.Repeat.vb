' Length units run from Millimeter as 0 to Foot as 4, and NotSupported takes 5.
Namespace Geometry3D
Public Enum LengthUnitType
    Millimeter
    Centimeter
    Meter
    Inch
    Foot
    NotSupported
End Enum
End Namespace
