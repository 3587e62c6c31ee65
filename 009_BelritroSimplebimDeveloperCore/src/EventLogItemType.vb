''' <summary>
''' Event logging type
''' </summary>
''' <remarks></remarks>
Public Enum EventLogItemType
    ''' <summary>
    ''' An informational message
    ''' </summary>
    Info = 1

    ''' <summary>
    ''' A warning message
    ''' </summary>
    Warning = 2

    ''' <summary>
    ''' An error message
    ''' </summary>
    [Error] = 3

    ''' <summary>
    ''' A debug message
    ''' </summary>
    Debug = 4

    ''' <summary>
    ''' Begins a grouping of messages
    ''' </summary>
    GroupStart = 5

    ''' <summary>
    ''' Ends a grouping of messages
    ''' </summary>
    GroupEnd = 6

    ' The item types parts 020 and 023 name.
    Exception = 7

    CriticalError = 10
End Enum
