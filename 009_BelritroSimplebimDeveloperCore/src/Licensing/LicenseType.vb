Namespace Licensing
''' <summary>
''' Different license types
''' </summary>
''' <remarks></remarks>
Public Enum LicenseType
    ''' <summary>
    ''' The license represents an evaluation
    ''' </summary>
    ''' <remarks></remarks>
    Evaluation = 1

    ''' <summary>
    ''' The license represents a commercial license
    ''' </summary>
    ''' <remarks></remarks>
    Commercial = 2

    ''' <summary>
    ''' The license represents a non-commercial license
    ''' </summary>
    ''' <remarks></remarks>
    NonCommercial = 3

    ''' <summary>
    ''' The license represents a developer license
    ''' </summary>
    ''' <remarks></remarks>
    Developer = 4

    ''' <summary>
    ''' The license represents a pre-release license
    ''' </summary>
    ''' <remarks></remarks>
    PreRelease = 5

    ' The licence types parts 005 and 021 name.
    Academic = 6

    GPL = 7

    Unknown = 0
End Enum
End Namespace
