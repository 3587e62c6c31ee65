''' <summary>
''' Defines types of values.
''' </summary>
Public Enum ValuesType

    ''' <summary>
    ''' No validation performed yet, type of values cannot be determined.
    ''' </summary>
    [Unknown] = 0

    ''' <summary>
    ''' Proposed values.
    ''' </summary>
    Proposed = 1

    ''' <summary>
    ''' Allowed and not allowed values.
    ''' </summary>
    AllowedOrNotAllowed = 2

End Enum
