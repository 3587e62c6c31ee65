Namespace Global.HiddenStrings
    ''' <summary>
    ''' Stand-in for the hidden-string helper that CubeIdentityCollection names and no file defines.
    ''' It decodes nothing: a text id gives a stable GUID-shaped text made from the number.
    ''' </summary>
    Friend Module IdentityTexts

        Friend Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Module
End Namespace
