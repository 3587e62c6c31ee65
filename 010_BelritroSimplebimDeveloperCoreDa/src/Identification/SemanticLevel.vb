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
    ' Names other parts use: Regional is Region; the others are levels of their own
    Regional = Region
    Invalid = 0
    DesignDomain = 8
    Strict = 9
    Weak = 10
End Enum
End Namespace
