' Stand-in for the hidden-string helper the frame calls and no file declares: ResourceStrings.StringTable
' (GetString hands out texts, GetFlag answers flags; also reached as StringTable through
' Imports ResourceStrings). The hidden texts are not decoded: each number gives a
' stable stand-in text made from it, and each flag answers False.
Namespace ResourceStrings

    Friend NotInheritable Class StringTable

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

' The same stand-in under the name ApplicationWorkspace calls it by (Core.Localization.Language).
Namespace Global.Belritro.Simplebim.Developer.Core.Localization

    Friend NotInheritable Class Language

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return Global.ResourceStrings.StringTable.GetString(id)
        End Function

    End Class

End Namespace

' The same stand-in under the name ASyncFileExporter calls it by (GB.GeneralHelper.Language.LOC).
Namespace Global.GB.GeneralHelper

    Friend NotInheritable Class Language

        Private Sub New()
        End Sub

        Friend Shared Function LOC(ByVal id As Integer) As String
            Return Global.ResourceStrings.StringTable.GetString(id)
        End Function

    End Class

End Namespace
