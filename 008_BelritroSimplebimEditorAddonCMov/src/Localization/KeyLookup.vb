' Missing from the first commit: the helper that hands out the add-on's hidden strings (settings
' keys, labels, data member names). The texts stay hidden: each number gives a stable stand-in text
' made from it, distinct per number, that New Guid still parses.
Namespace Localization

    Friend NotInheritable Class KeyLookup

        Friend Shared Function GetString(id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Shared Function Translate(id As Integer) As String
            Return GetString(id)
        End Function

    End Class

End Namespace
