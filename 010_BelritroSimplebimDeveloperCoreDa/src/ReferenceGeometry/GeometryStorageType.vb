Namespace ReferenceGeometry
Public Enum GeometryStorageType As Integer
    ''' <summary>
    ''' Default is zero, so an uninitialized field reads as Default.
    ''' </summary>
    [Default] = 0
    Native = 1
    Compressed = 2
    Array = 4
End Enum
End Namespace
