' Stand-in for the hidden-string helper IFCFlatLayer.AttributeMapping.vb calls (GetString(&Hxxxx)), defined nowhere in
' the first commit. The hidden texts are not decoded: each number gives a stable stand-in text made
' from it.
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Friend Module HiddenStrings

        Friend Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Module

End Namespace
