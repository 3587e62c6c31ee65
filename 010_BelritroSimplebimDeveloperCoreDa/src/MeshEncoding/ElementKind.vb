' Written for part 010 from its callers (BoundingBoxBuilderBase.WriteValue/ReadValue, MeshWriter): the width of one
' stored index. MeshWriter sizes its index streams as count * CByte(kind) and writes the kind as one byte, so each
' value is its width in bytes.
Namespace Global.MeshEncoding

    Friend Enum ElementKind As Byte
        Onebyte = 1
        Twobytes = 2
        Fourbytes = 4
    End Enum

End Namespace
