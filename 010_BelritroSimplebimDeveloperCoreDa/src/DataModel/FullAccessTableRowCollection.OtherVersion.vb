' Resets change tracking: the row dictionary marks everything unchanged, then each row clears its
' own changed flag.
Namespace DataModel
    Partial Public NotInheritable Class FullAccessTableRowCollection

        Friend Sub SetRowsToUnchanged()

            _dictRow.SetAllToUnchanged()

            For Each _row As FullAccessRow In Me
                _row.HasBeenChanged_SetFalse()
            Next

        End Sub

    End Class
End Namespace
