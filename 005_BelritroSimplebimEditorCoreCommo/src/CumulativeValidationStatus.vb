''' <summary>
''' Folds a series of validation statuses into one by keeping the most severe seen so far, ranked
''' Unknown, NotValidated, Passed, Warning, Failed; Status reports that result.
''' </summary>
Public Class CumulativeValidationStatus
    ''' <summary>
    ''' The current validation status
    ''' </summary>
    Private _currentStatus As ValidationStatus


    ''' <summary>
    ''' Gets the current status
    ''' </summary>
    Public ReadOnly Property Status As ValidationStatus
        Get
            Return Me._currentStatus
        End Get
    End Property


    ''' <summary>
    ''' Each case can only raise the rank, so call order does not matter; for example, Passed, then
    ''' Warning, then Passed leaves Warning. An Unknown item matches no case and changes nothing.
    ''' </summary>
    Public Sub Update(item As ValidationStatus)
        Select Case item
            Case ValidationStatus.Failed
                Me._currentStatus = ValidationStatus.Failed

            ' NotValidated replaces only Unknown, so it never hides a Passed result.
            Case ValidationStatus.NotValidated
                If Me._currentStatus = ValidationStatus.Unknown Then
                    Me._currentStatus = ValidationStatus.NotValidated
                End If

            Case ValidationStatus.Passed
                If Me._currentStatus = ValidationStatus.Unknown OrElse Me._currentStatus = ValidationStatus.NotValidated Then
                    Me._currentStatus = ValidationStatus.Passed
                End If
            Case ValidationStatus.Warning
                If Me._currentStatus = ValidationStatus.Unknown OrElse Me._currentStatus = ValidationStatus.NotValidated OrElse Me._currentStatus = ValidationStatus.Passed Then
                    Me._currentStatus = ValidationStatus.Warning
                End If

        End Select

    End Sub

End Class
