''' <summary>
''' How two items sit in space, from duplicate to touching; Unknown is zero, None is separate.
''' </summary>
Public Enum SpatialRelationship
    Unknown
    None
    Duplicate
    Inside
    Overlapping
    Through
    Touching
End Enum
