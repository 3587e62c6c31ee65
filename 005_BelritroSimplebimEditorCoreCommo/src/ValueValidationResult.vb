''' <summary>
''' The result of validating one value: its status, the type and title of the rule, and a message.
''' Written from its callers (the GetValueValidationResult methods and StringValueValidationResult).
''' </summary>
Public Class ValueValidationResult
    Inherits ValidationResultBase

    Friend Sub New(status As ValidationStatus, type As ValidationResultType, title As String, message As String)
        SetStatus(status)
        SetValidationTitle(type, title)
        SetValidationMessage(message)
    End Sub

    Friend Sub New(value As String)
        Me.Value = value
    End Sub

    ''' <summary>The validated value, for a result made from a value.</summary>
    Public ReadOnly Property Value As String

End Class
