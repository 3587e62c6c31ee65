' Stand-in for the hidden-string helper that ModelView/TableViewBase.vb calls as
' BTFY13PD5UF4WC4H18.KGBOBX7BANBFA22HP9.OL99UkmDA. The hidden texts are not decoded: each number
' gives a stable stand-in text made from it.
Namespace BTFY13PD5UF4WC4H18

    Friend NotInheritable Class KGBOBX7BANBFA22HP9

        Private Sub New()
        End Sub

        Friend Shared Function OL99UkmDA(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace

' Stand-in for the hidden-string helper that IniConfig/IniFile.vb calls as
' ResourceStrings.StringTable.i8GtRH2g4E (the same stand-in text).
Namespace ResourceStrings

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function i8GtRH2g4E(ByVal id As Integer) As String
            Return BTFY13PD5UF4WC4H18.KGBOBX7BANBFA22HP9.OL99UkmDA(id)
        End Function

    End Class

End Namespace
