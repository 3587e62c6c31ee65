' Stand-in for the hidden-string helper that InverseAndJump.vb calls as StringLib.GetString.
' The hidden texts are not decoded: each number gives a stable stand-in text made from it.
Friend NotInheritable Class StringLib

    Private Sub New()
    End Sub

    Friend Shared Function GetString(ByVal id As Integer) As String
        Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
    End Function

End Class
