Namespace DataModel
''' <summary>
''' Byte-backed with gaps: only 1 and 5 are defined.
''' </summary>
Public Enum TableType As Byte
    FullAccess = 1
    MemoryStream = 5
    ' Names the importers give the table kinds: the default kind, and the kind of tables they mark apart
    Master = FullAccess
    Main = FullAccess
    PropertiesTables = FullAccess
    Triangles = FullAccess
    [Object] = MemoryStream
    TypeTables = MemoryStream
    _Time = MemoryStream
    Hidden = MemoryStream
    FieldTable = MemoryStream
    TemplateTable = MemoryStream
End Enum
End Namespace
