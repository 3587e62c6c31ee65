' Stand-ins for the obfuscator's string helpers that part 020 calls and no file holds (see
' BUILD.md, hidden strings): nothing is decoded; each id gives a fixed GUID-shaped text.
Friend Module HiddenStrings

    Friend Function GetText(ByVal id As Integer) As String
        Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
    End Function

    Friend Function CStrSafe(ByVal value As Object) As String
        If value Is Nothing Then Return String.Empty
        Return CStr(value)
    End Function

End Module
