' Written for the build: SR(n), the hidden-string helper the cell-value lists call (defined nowhere).
' It returns a stand-in text made from the number, not the hidden text.
Namespace DataModel.CellValues

    Friend Module HiddenStrings

        Friend Function SR(id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Module

End Namespace
