Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification



    ''' <summary>
    ''' This Identity collection holds data for <see cref="CubeIdentitySource"></see>.Tables only. 
    ''' </summary>
    Public NotInheritable Class TableIdentityCollection
        Inherits ItemIdentityCollection


        Private mTable As Table
        ''' <summary>
        ''' Maps a cube identity key to the key of the column in mTable that uses it, with one entry
        ''' per identity.
        ''' </summary>
        Private used_table_in_column As Dictionary(Of Integer, Integer)

        ''' <summary>The identities of a table, registered with the table itself.</summary>
        Friend Sub New(ByVal parent As Table)
            MyBase.New(parent)
            mTable = parent
            used_table_in_column = New Dictionary(Of Integer, Integer)
        End Sub



        ''' <summary>
        ''' Gets the identities retrieved from referenced Cube (used in <see cref="Table.Columns"/> of the corresponding Table in the Model.
        ''' </summary>
        ''' <value>The identities.</value>
        Public ReadOnly Property ColumnIdentities() As ReadonlyIdentityCollection
            Get

                CheckDisposed()

                Dim localCubeIdentities As CubeIdentityCollection = Me.Parent.Identities

                ' der Column Identifier holen und speichern =========================================================

                Dim newIdentities As _
                    New List(Of IdentityBase)

                ' A new list is built on every call, so the returned collection is a snapshot in
                ' dictionary enumeration order.
                For Each keyValuePair In used_table_in_column

                    ' indicates the column being used in model.
                    Dim column_identity_key = keyValuePair.Key

                    ' append the cube identity (item) in the table
                    Dim cube_identity_item As IdentityBase = localCubeIdentities.Item(column_identity_key)
                    newIdentities.Add(cube_identity_item)

                Next

                ' und zurückgeben
                Return New ReadonlyIdentityCollection(newIdentities)

            End Get

        End Property

        ''' <summary>
        ''' uses the cube identity key found in <paramref name="key"/> to lookup the identity item in the cube 
        ''' to lookup the Column item in the referenced Table (used in <see cref="Table.Columns"/> of this instance.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Public Function GetUsedInColumn(ByVal key As String) As ColumnBase

            Dim column_identity As IdentityBase = Nothing
            CheckDisposed()

            If (Me.Parent.Identities.TryGetValue(key, column_identity) = True) Then

                Return lookupColumn(column_identity.KeyValue)

            End If

            Return Nothing

        End Function


        ''' <summary>
        ''' uses the cube identity item 
        ''' to lookup the Column item in the referenced Table (used in <see cref="Table.Columns"/> of this instance.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        Public Function GetUsedInColumn(ByVal item As IdentityBase) As ColumnBase

            CheckDisposed()
            Return lookupColumn(item.KeyValue)

        End Function



        ''' <summary>
        ''' uses the cube identity key 
        ''' to lookup the Column item in the referenced Table (used in <see cref="Table.Columns"/> of this instance.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Public Function GetUsedInColumn(ByVal key As IdentityKey) As ColumnBase

            ' No CheckDisposed here, because lookupColumn performs it.
            Return lookupColumn(key.Value)

        End Function

        Friend Function lookupColumn(column_identity_key As Integer) As ColumnBase

            CheckDisposed()

            Dim column_key As Integer = lookupColumnKey(column_identity_key)

            ' Zero means no mapping, because lookupColumnKey returns the Integer default 0 when
            ' the identity is absent.
            If (column_key <> 0) Then

                Return mTable.Columns.ItemByKeyValue(column_key)

            End If

            Return Nothing

        End Function


        Public Function GetUsedInColumnKey(ByVal key As String) As ColumnKey

            ' der column identifier holen und speichern =============================================

            Dim column_identity As IdentityBase = Nothing
            CheckDisposed()

            If (Me.Parent.Identities.TryGetValue(key, column_identity) = True) Then

                Return New ColumnKey(lookupColumnKey(column_identity.KeyValue))

            End If

            ' An unknown string key returns Nothing, whereas an unmapped identity below yields a
            ' ColumnKey built from 0.
            Return Nothing

        End Function

        Public Function GetUsedInColumnKey(ByVal item As IdentityBase) As ColumnKey

            CheckDisposed()
            Return New ColumnKey(lookupColumnKey(item.KeyValue))

        End Function


        Public Function GetUsedInColumnKey(ByVal key As IdentityKey) As ColumnKey

            Return New ColumnKey(lookupColumnKey(key.Value))

        End Function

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
                Me.Model.Identities.AddUsedInColumn(cIdentity, column_key)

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

                Return Me.Model.Identities.RemoveUsedInColumn(column_identity_key, table_in_column_key)

            Else

                Return False

            End If

        End Function

        Friend Function lookupColumnKey(column_identity_key As Integer) As Integer

            Dim column_key As Integer

            CheckDisposed()

            If (used_table_in_column.TryGetValue(column_identity_key, column_key) = True) Then

                Return column_key

            Else

                ' Nothing converts to 0 for Integer, which callers read as not found.
                Return Nothing

            End If

        End Function


        Friend Sub clearAll()

            ' Skipped once disposed; the table and the map are released together with the items.
            If (IsDisposed = False) Then

                mTable = Nothing
                used_table_in_column = Nothing

                FinalDispose()

            End If

        End Sub


        Friend Sub disposeAll()

            ' Unlike clearAll, this runs even when already disposed.
            mTable = Nothing
            used_table_in_column = Nothing

            DisposeManaged()

        End Sub


    End Class

End Namespace
