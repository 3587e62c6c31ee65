''' <summary>
''' A string encoding
''' </summary>
''' <remarks></remarks>
Public Enum StringEncoding
    ''' <summary>
    ''' Unknown encoding
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' The encoding is ASCII
    ''' </summary>
    ''' <remarks></remarks>
    ASCII = 1

    ''' <summary>
    ''' The encoding uses code pages
    ''' </summary>
    ''' <remarks></remarks>
    Codepage = 2

    ''' <summary>
    ''' The encoding is unicode
    ''' </summary>
    ''' <remarks></remarks>
    Unicode = 3
End Enum
