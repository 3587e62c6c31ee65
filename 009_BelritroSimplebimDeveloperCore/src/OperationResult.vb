''' <summary>
''' The result of most Simplebim operations. The interpretation of the result can change depending on contexts. Usually, the result is interpreted as follows:
''' <list type="bullet">
''' <item>OK: the operation succeeded</item> 
''' <item>Cancel: the operation was cancelled by the user</item>
''' <item>Fail: there was a failure (the operation did not succeed)</item> 
''' </list>

''' </summary>
''' <remarks></remarks>
Public Enum OperationResult
    ''' <summary>
    ''' The operation was successful
    ''' </summary>
    ''' <remarks></remarks>
    OK = 1

    ''' <summary>
    ''' The operation failed
    ''' </summary>
    ''' <remarks></remarks>
    Fail = -1

    ''' <summary>
    ''' The operation was cancelled by the user
    ''' </summary>
    ''' <remarks></remarks>
    Cancel = 0

    ' Names the other parts use for the same three results.
    Success = OK
    Succeeded = OK
    Failed = Fail
    [Error] = Fail
    Errors = Fail
    Exception = Fail
    Cancelled = Cancel
End Enum
