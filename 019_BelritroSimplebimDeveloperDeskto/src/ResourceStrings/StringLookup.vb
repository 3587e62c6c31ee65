' Stand-in for the hidden-string helper part 019 calls and no file declares:
' ResourceStrings.StringLookup (GetString, in CadFaster3DEngine.vb, CadFaster3DEngine.Actors.vb and
' BelritroWepStep.vb). The hidden texts are not decoded: each number gives a stable stand-in text made
' from it.
Namespace ResourceStrings

    Friend NotInheritable Class StringLookup

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace
