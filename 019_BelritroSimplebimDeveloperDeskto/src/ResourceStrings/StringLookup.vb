' Stand-in for the hidden-string helper part 019 calls and no file declares:
' ResourceStrings.StringLookup (d7jWb5usak in CadFaster3DEngine.vb and BelritroWepStep.vb,
' GetString in CadFaster3DEngine.Actors.vb). The hidden texts are not decoded: each number gives a
' stable stand-in text made from it.
Namespace ResourceStrings

    Friend NotInheritable Class StringLookup

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Shared Function d7jWb5usak(ByVal id As Integer) As String
            Return GetString(id)
        End Function

    End Class

End Namespace
