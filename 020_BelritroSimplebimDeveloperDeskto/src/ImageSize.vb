''' <summary>
''' Image sizes numbered 1 to 7, so 0 names no size and an unset value matches none.
''' </summary>
Public Enum ImageSize
    Size16 = 1
    Size24 = 2
    Size32 = 3
    Size48 = 4
    Size64 = 5
    Size128 = 6
    Size256 = 7
End Enum
