' Stand-in for the hidden-string helper that part 023 calls and that no file declares:
' ResourceStrings.StringTable.GetString (the DesktopApplication files, also reached as StringTable
' through Imports ResourceStrings, and through GetResourceString). The hidden texts
' are not decoded: each number gives a stable stand-in text made from it.
Namespace ResourceStrings

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace
