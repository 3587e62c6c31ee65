' Lists five length units plus NotSupported, numbered 0 to 5 in declaration order.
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
