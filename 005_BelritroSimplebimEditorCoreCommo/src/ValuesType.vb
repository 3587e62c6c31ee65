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

    ' Names the template engine (006) and the group rows give the allowed/not allowed rows, which the validators look up.
    StringOperators = AllowedOrNotAllowed
    RequireAnyOf = AllowedOrNotAllowed

End Enum
