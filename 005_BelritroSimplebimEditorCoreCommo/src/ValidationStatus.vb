Imports System.ComponentModel
''' <summary>
''' Summarizes the state of validation of the tested target.
''' </summary>
Public Enum ValidationStatus

    ''' <summary>
    ''' Validation is not yet performed.
    ''' </summary>
    [NotValidated] = 0

    ''' <summary>
    ''' Target passed validation.
    ''' </summary>
    [Passed] = 1

    ''' <summary>
    ''' Target passed validation with suggestion for improvement.
    ''' </summary>
    Warning = 2

    ''' <summary>
    ''' Target failed validation.
    ''' </summary>
    [Failed] = 3

    ''' <summary>
    ''' Unknown state.
    ''' </summary>
    [Unknown] = -1

End Enum
