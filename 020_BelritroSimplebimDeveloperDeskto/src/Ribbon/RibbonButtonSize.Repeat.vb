Namespace Ribbon
''' <summary>Enumeration of button sizes.</summary>
Public Enum RibbonButtonSize

    ''' <summary>
    ''' Starts at 1, so zero matches neither Small nor Large.
    ''' </summary>
    Small = 1
    Large = 2

End Enum
End Namespace
