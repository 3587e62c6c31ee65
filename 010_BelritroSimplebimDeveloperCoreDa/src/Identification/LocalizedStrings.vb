Namespace Identification

    ''' <summary>
    ''' The hidden-string helper the identification collections call as LS(n) (defined nowhere): it gives
    ''' a stable stand-in text made from the number, not the hidden text.
    ''' </summary>
    Friend Module LocalizedStrings

        Friend Function LS(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Module

End Namespace
