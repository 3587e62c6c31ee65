' Stand-in for the hidden-string helper FlatLayer.PropertyColumns.OtherVersion.vb calls (EncodedStrings.GetString), defined
' nowhere in the first commit. The hidden texts are not decoded: each number gives a stable stand-in
' text made from it.
Friend NotInheritable Class EncodedStrings

    Private Sub New()
    End Sub

    Friend Shared Function GetString(ByVal id As Integer) As String
        Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
    End Function

End Class
