' Stand-ins for the hidden-string helpers that part 025 calls: StringResources.StringResources
' (GetString, GetFlag, IsEnabled; files of namespace-level calls reach it as
' StringResources.GetString) and HiddenStrings.StringResources (GetString, TestFlag).
' The hidden texts are not decoded: each number gives a stable stand-in text made from it, and a
' flag answers False.
Namespace StringResources

    Friend Module StringResources

        Friend Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Function GetFlag(ByVal id As Integer) As Boolean
            Return False
        End Function

        Friend Function IsEnabled(ByVal id As Integer) As Boolean
            Return False
        End Function

    End Module

End Namespace

Namespace HiddenStrings

    Friend Module StringResources

        Friend Function GetString(ByVal id As Integer) As String
            Return Global.StringResources.StringResources.GetString(id)
        End Function

        Friend Function TestFlag(ByVal id As Integer) As Boolean
            Return False
        End Function

    End Module

End Namespace
