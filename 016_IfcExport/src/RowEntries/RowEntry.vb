' Pairs a data row with a Long index in a small value type that is copied on assignment.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace RowEntries
    Friend Structure RowEntry
        Friend Row As Row
        Friend Index As Long

        Friend Sub New(sourceRow As Row, entryIndex As Long)
            Row = sourceRow
            Index = entryIndex
        End Sub

    End Structure
End Namespace
