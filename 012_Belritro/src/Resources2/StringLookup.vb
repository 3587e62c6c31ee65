' Stand-in for the hidden-string helper that the IFC2x3 classification and table files call as
' Resources2.StringLookup (GetString, GetFlag). The hidden texts are not decoded: each number gives a
' stable stand-in text made from it, and the flag helper answers False.
Namespace Resources2

    Friend NotInheritable Class StringLookup

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Shared Function GetFlag(ByVal id As Integer) As Boolean
            Return False
        End Function

    End Class

End Namespace
