Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Commands

    ''' <summary>
    ''' Maps a possibly stale row (one a command captured before an undo or redo replaced it) to the
    ''' row with the same table and row key in the given model (CommandEngine.ResolveRowTable).
    ''' Written from that caller.
    ''' </summary>
    Friend NotInheritable Class RowTracker

        Friend Function GetCurrentRow(row As Row, model As Model) As Row
            If row Is Nothing OrElse model Is Nothing Then Return row
            Dim table As Table = model.Tables(row.Table.KeyValue)
            Dim current As Row = Nothing
            If table IsNot Nothing AndAlso table.TryGetRow(row.KeyValue, current) Then Return current
            Return row
        End Function

    End Class

    ''' <summary>
    ''' The row-group counterpart that CommandEngine hands to the row group commands; written from
    ''' CommandEngine, which only creates and passes it.
    ''' </summary>
    Friend NotInheritable Class RowGroupTracker
    End Class

End Namespace
