' Stand-in for the hidden-string helper that ModelView/TableViewBase.vb calls as
' HiddenStrings.IdentityTexts.GetString. The hidden texts are not decoded: each number
' gives a stable stand-in text made from it.
Namespace HiddenStrings

    Friend NotInheritable Class IdentityTexts

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace

' Stand-in for the hidden-string helper that IniConfig/IniFile.vb calls as
' ResourceStrings.StringTable.GetString (the same stand-in text).
Namespace ResourceStrings

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return HiddenStrings.IdentityTexts.GetString(id)
        End Function

    End Class

End Namespace
