' The group rule rows ValuesTableWrapper.DeleteRow looks for, written from its callers: a group whose objects
' are not allowed (ValuesRowWrapper's MUST_BE_EMPTY marker) and a group that is missing when required (REQUIRE_GROUP).
Friend Class PropertyConstants
    Friend Class IsAllowed
        Public Const SourceKey As String = "MUST_BE_EMPTY" ' ValuesRowWrapper.VALUE_MUST_BE_EMPTY
    End Class
    Friend Class IsMissing
        Public Const SourceKey As String = "REQUIRE_GROUP" ' ValuesRowWrapper.VALUE_REQUIRE_GROUP
    End Class
End Class
