' Moved from Cube.Appearances.vb: the members of the string-store version of the cube's strings (a StringStore with
' Items and a StringValueCache, read by RowCellCollection.AddStringsAndDates.vb). StringStore and StringTables.StringValueCache
' are defined nowhere; the built string table is Cube.StringsAndStreamKeys.vb's (_strings by value, _stringKeys by key, GetStringKey/GetStringValue).
Partial Public NotInheritable Class Cube

    ''' <summary>
    ''' Returns the string store of the current cube.
    ''' </summary>
    Friend ReadOnly Property Strings As StringStore
        Get
            Return Me._strings
        End Get
    End Property

    ''' <summary>
    ''' Purges the string store and removes duplicates and unreferenced items.
    ''' </summary>
    Public Sub PurgeStrings()
        ThrowIfDisposed()
        ' Purges the store's item collection in place through the shared StringStore routine.
        StringStore.PurgeStrings(Me.Strings.Items)
    End Sub

End Class
