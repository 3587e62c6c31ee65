' Reflectance models are stored as a Byte, with zero meaning none is defined.
Namespace ReferenceGeometry
Public Enum ReflectanceMethod As Byte
    NotDefined = 0
    Blinn = 1
    Flat = 2
    Glass = 3
    Matt = 4
    Metal = 5
    Mirror = 6
    Phong = 7
    Plastic = 8
    Strauss = 9
End Enum
End Namespace
