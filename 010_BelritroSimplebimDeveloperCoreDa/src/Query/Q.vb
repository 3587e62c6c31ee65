Namespace Query

    ''' <summary>
    ''' Written for the build from its one caller, ExpressionConstant: the helper that turns the
    ''' hidden (encrypted) string literals back into text. The hidden texts are not decoded; each
    ''' call returns a stable stand-in made from its argument, in the project's GUID shape.
    ''' </summary>
    Friend NotInheritable Class Q

        Friend Shared Function s(value As String) As String
            ' FNV-1a over the characters, so equal arguments give equal stand-ins on every run.
            Dim hash As UInteger = 2166136261UI
            For Each c As Char In value
                hash = CUInt((CULng(hash Xor AscW(c)) * 16777619UL) And &HFFFFFFFFUL)
            Next
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", hash)
        End Function

    End Class

End Namespace
