Namespace Identification
''' <summary>
''' Global is bracketed as a keyword; values start at 1.
''' </summary>
Public Enum SemanticLevel
    [Global] = 1
    Region = 2
    Organization = 3
    Project = 4
    User = 5
    AdHoc = 6
    Other = 7
End Enum
End Namespace
