' Runtime configuration keys and values the validation engine reads, written from its callers.
' The callers do not show the key texts: each key holds its own name.
Friend Class ConfigKeys
    Public Const I_ValidationSettingsOfV_AggregateTables As String = "I_ValidationSettingsOfV_AggregateTables"
    Public Const S_RequiredRowType As String = "S_RequiredRowType"
    Public Const S_ForbiddenRowType As String = "S_ForbiddenRowType"
End Class

' How included aggregation (v_Aggregate) tables are validated (ResolveApplicationRuntimeConfiguration).
Friend Enum AggregationTableValidationppcsEnum
    hide
    showButDontValidate
    showAndValidate
    showAsPassed
End Enum
