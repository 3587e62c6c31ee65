' Stand-ins for the hidden-string helpers that part 016 calls and that no file declares:
' StringLookup.StringTable (GetString, IsSkipped, IsEnabled; the IfcExporter partials and
' DecubifierConfiguration, also reached as StringTable through Imports StringLookup) and
' StringPool.StringTable (Decubifier.vb, ModelSettingsReader). The hidden texts are not decoded: each
' number gives a stable stand-in text made from it, and each flag helper answers False.
Namespace StringLookup

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Shared Function IsSkipped(ByVal id As Integer) As Boolean
            Return False
        End Function

        Friend Shared Function IsEnabled(ByVal id As Integer) As Boolean
            Return False
        End Function

    End Class

End Namespace

Namespace StringPool

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace
