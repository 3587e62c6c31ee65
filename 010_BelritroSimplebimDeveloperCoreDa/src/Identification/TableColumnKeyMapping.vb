' Pairs a table's identity key with a dictionary from ColumnKey to IdentityKey; the dictionary
' starts empty.
Namespace Identification
Friend Class TableColumnKeyMapping

    Friend Sub New(tableIdentity As Identification.IdentityKey)

        Me.TableKey = tableIdentity
        Me.ModelColumnKeyValueColumnKeyMapping = New Dictionary(Of Identification.ColumnKey, Identification.IdentityKey)

    End Sub

    Friend ReadOnly Property TableKey As Identification.IdentityKey

    ''' <summary>
    ''' ReadOnly fixes only the dictionary reference, so entries can still be added and removed.
    ''' </summary>
    Friend ReadOnly Property ModelColumnKeyValueColumnKeyMapping As Dictionary(Of Identification.ColumnKey, Identification.IdentityKey)

End Class
End Namespace
