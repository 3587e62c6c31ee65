' Stand-in for the hidden-string helper part 022 calls and no file declares:
' Licensing.LicenseManager.ResolveString (controlSchemaTables and its designer). Despite its name
' it checks no licence: it turns a number into a text. The hidden texts are not decoded: each
' number gives a stable stand-in text made from it.
Namespace Licensing

    Friend NotInheritable Class LicenseManager

        Private Sub New()
        End Sub

        Friend Shared Function ResolveString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace
