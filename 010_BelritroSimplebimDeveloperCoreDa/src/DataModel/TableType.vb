Namespace DataModel
''' <summary>
''' Byte-backed with gaps: only 1 and 5 are defined.
''' </summary>
Public Enum TableType As Byte
    FullAccess = 1
    MemoryStream = 5
End Enum
End Namespace
