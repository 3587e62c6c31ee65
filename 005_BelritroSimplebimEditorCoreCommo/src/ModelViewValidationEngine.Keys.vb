' Runtime configuration keys and values the validation engine reads, written from its callers.
' The callers do not show the key texts: the runtime key holds its own name.
Friend Class ConfigKeys
    Public Const I_ValidationSettingsOfV_AggregateTables As String = "I_ValidationSettingsOfV_AggregateTables"
    ' The group rule markers ValuesRowWrapper writes for a required group and a group that must be empty.
    Public Const S_RequiredRowType As String = "REQUIRE_GROUP" ' ValuesRowWrapper.VALUE_REQUIRE_GROUP
    Public Const S_ForbiddenRowType As String = "MUST_BE_EMPTY" ' ValuesRowWrapper.VALUE_MUST_BE_EMPTY
End Class

' How included aggregation (v_Aggregate) tables are validated (ResolveApplicationRuntimeConfiguration).
Friend Enum AggregationTableValidationppcsEnum
    hide
    showButDontValidate
    showAndValidate
    showAsPassed
End Enum
