' Each value is 100 minus its transparency percent, so Transparent25 is 75, while Undefined is -1.
Namespace ReferenceGeometry
Public Enum TransparencyType As Integer
    Undefined = -1
    Opaque = 100
    Transparent25 = 75
    Transparent50 = 50
    Transparent75 = 25
    Invisible = 0
End Enum
End Namespace
