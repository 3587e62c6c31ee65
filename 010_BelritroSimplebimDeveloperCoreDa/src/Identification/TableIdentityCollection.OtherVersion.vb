Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification



    ''' <summary>
    ''' This Identity collection holds data for <see cref="CubeIdentitySource"></see>.Tables only. 
    ''' </summary>
    Public NotInheritable Class TableIdentityCollection
        Inherits ItemIdentityCollection

        ''' <summary>
        ''' Returns False for an identity already mapped and leaves the model untouched; otherwise
        ''' both the map and the model register it.
        ''' </summary>
        Friend Function addColumnIdentity(ByVal cIdentity As IdentityBase, ByVal table_in_column_key As Integer, ByVal column_key As Integer) As Boolean

            CheckDisposed()

            If (used_table_in_column.ContainsKey(cIdentity.KeyValue) = False) Then

                used_table_in_column.Add(cIdentity.KeyValue, table_in_column_key)

                ' The model receives column_key, while the map keeps table_in_column_key for later
                ' lookups against mTable.
                Me.Model.Identities.addIdentity(cIdentity, column_key)

                Return True

            Else

                Return False

            End If

        End Function

        Friend Function removeColumnIdentity(ByVal column_identity_key As Integer, ByVal table_in_column_key As Integer) As Boolean

            CheckDisposed()

            ' The model is only asked to remove what this map held, so an unknown key returns
            ' False without reaching it.
            If (used_table_in_column.Remove(column_identity_key) = True) Then

                Return Me.Model.Identities.removeIdentity(column_identity_key, table_in_column_key)

            Else

                Return False

            End If

        End Function

End Class

End Namespace
