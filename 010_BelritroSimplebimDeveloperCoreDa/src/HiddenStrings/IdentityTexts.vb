Namespace Global.uVeFxBxKVDKi9kBr4J6
    ''' <summary>
    ''' Stand-in for the hidden-string helper that CubeIdentityCollection names and no file defines.
    ''' It decodes nothing: a text id gives a stable GUID-shaped text made from the number.
    ''' </summary>
    Friend Module HrfAlrxZXWgp7ha0UH5

        Friend Function vsmLtc7WGa(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Module
End Namespace
