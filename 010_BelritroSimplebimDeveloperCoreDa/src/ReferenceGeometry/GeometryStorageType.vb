Namespace ReferenceGeometry
Public Enum GeometryStorageType As Integer
    ''' <summary>
    ''' Default is zero, so an uninitialized field reads as Default.
    ''' </summary>
    [Default] = 0
    Native = 1
    Compressed = 2
    Array = 4
    None = [Default]
    ' Reference geometry kept in a file beside the cube (023 DesktopApplication)
    File = 8
End Enum
End Namespace
