' Records which of the cube's identities one model uses, and how it uses them. An identity can be
' assigned to at most one table, and it can be used in the columns of any number of tables. An
' identity stays in the enumerable list while it has either kind of usage. The add methods put it
' in the list on its first usage, and the remove methods take it out once both kinds of usage are
' gone. String-key lookups first resolve the key to an integer key value through the model's cube
' identities, then query the integer-keyed dictionaries. Members that call CheckDisposed throw
' ObjectDisposedException after CleanUp.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Imports System.Collections
Imports System.Runtime.CompilerServices


#End Region 'Imports


Namespace Identification

    ''' <summary>
    ''' Contains task relevant <see cref="IdentityBase">identities</see> belonging to a <see cref="Model"></see>.
    ''' </summary>
    ''' <remarks>
    ''' <para>A <see cref="CubeIdentityCollection">Cube interface</see> works as a pool for all Identifiers. One particular <see cref="Model"></see> 
    ''' normally stores only a fraction of the Cubes <see cref="IdentityBase">identities</see> in a <see cref="ModelIdentityCollection"></see> interface.</para></remarks>

    Public NotInheritable Class ModelIdentityCollection
        Implements IEnumerable(Of IdentityBase)
        Implements IEnumerable

#Region "Declarations"

        ''' <summary>
        ''' Gets a value that determines if the <see cref="ModelIdentityCollection"></see>  is disposed.
        ''' </summary>
        ''' <value>Boolean</value>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Owning model: its cube resolves string keys to identities and key values, and its table
        ''' collection resolves stored table key values back to tables.
        ''' </summary>
        Private _model As DataModel.Model

        ''' <summary>
        ''' Identities currently in use, keyed by identity key value. An entry exists exactly while
        ''' the key is present in _usedInTable or _usedInColumns.
        ''' </summary>
        Private _list As Dictionary(Of Int32, IdentityBase)
        ''' <summary>
        ''' Maps an identity key value to the key value of the single table it is assigned to.
        ''' </summary>
        Private _usedInTable As Dictionary(Of Int32, Int32)
        ''' <summary>
        ''' Maps an identity key value to the set of table key values whose columns use that
        ''' identity. An entry is removed as soon as its set becomes empty.
        ''' </summary>
        Private _usedInColumns As Dictionary(Of Int32, HashSet(Of Int32))

        Private _isDisposed As Boolean

#End Region 'Declarations



#Region "Constructors"

        ''' <summary>
        ''' Starts with empty usage and CleanUp not yet called. Identities enter only through
        ''' AddUsedInTable or AddUsedInColumn.
        ''' </summary>
        Friend Sub New(model As Model)

            _model = model

            _list = New Dictionary(Of Int32, IdentityBase)

            _usedInTable = New Dictionary(Of Int32, Int32)

            _usedInColumns = New Dictionary(Of Int32, HashSet(Of Int32))

        End Sub


#End Region 'Constructors


#Region "Tables"

        ''' <summary>
        ''' Counts identities with at least one usage of either kind, not every identity in the
        ''' cube.
        ''' </summary>
        Public ReadOnly Property Count As Int32
            Get
                Return _list.Count
            End Get
        End Property

#End Region 'Tables


#Region "Indexers"

        ''' <summary>
        ''' Gets the <see cref="IdentityBase">identifier</see> that refers to the provided <see cref="CubeIdentityCollection">Cube Identifier</see> <paramref name="key" />.
        ''' </summary>
        ''' <param name="key">The <see cref="CubeIdentityCollection">Identifier Key</see> of the <see cref="Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase">identifier</see> that is located in the <see cref="CubeIdentityCollection">identity</see> collection.</param>
        Default Public ReadOnly Property Item(key As String) As IdentityBase
            Get
                Me.CheckDisposed

                Dim referenceKey As Int32

                ' A string the cube does not know returns Nothing. A string the cube knows but
                ' this model does not use fails in ItemByKeyValue instead.
                If Not _model.Cube.Identities.TryGetKeyValue(key, referenceKey) Then
                    Return Nothing
                End If

                Return Me.ItemByKeyValue(referenceKey)
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="IdentityBase">identifier</see> that refers to the provided <see cref="CubeIdentityCollection">Cube Identifier</see> <paramref name="key" />.
        ''' </summary>
        ''' <param name="key">The <see cref="CubeIdentityCollection">Identifier Key</see> of the <see cref="Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase">identifier</see> that is located in the <see cref="CubeIdentityCollection">identity</see> collection.</param>
        Default Public ReadOnly Property Item(key As IdentityKey) As IdentityBase
            Get
                Return Me.ItemByKeyValue(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Reads the dictionary indexer directly, so a key value not in use raises
        ''' KeyNotFoundException rather than returning Nothing.
        ''' </summary>
        Friend ReadOnly Property ItemByKeyValue(identityKeyValue As Int32) As IdentityBase
            Get
                Return _list(identityKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that determines if the <paramref name="key">provided</paramref> Identifier is available in the <see cref="ModelIdentityCollection">identity</see> collection.
        ''' </summary>
        ''' <param name="key">The <see cref="CubeIdentityCollection">Identifier Key</see> of the <see cref="Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase">identifier</see> that is to be checked if it is earlier located in the <see cref="CubeIdentityCollection">identity</see> collection.</param>
        Public ReadOnly Property Contains(key As String) As Boolean
            Get
                Dim item As IdentityBase = Nothing

                Me.CheckDisposed

                ' Resolves the string to the cube's identity object and then tests its key value
                ' here. An unknown string gives False without throwing.
                If _model.Cube.Identities.TryGetValue(key, item) Then
                    Return Me.ContainsKeyValue(item.KeyValue)
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that determines if the <paramref name="item">provided</paramref> Identity is available in the <see cref="ModelIdentityCollection">identity</see> collection.
        ''' </summary>
        ''' <param name="item">The Identity that is to be checked if it is earlier located in the <see cref="CubeIdentityCollection">identity</see> collection.</param>
        Public ReadOnly Property Contains(item As IdentityBase) As Boolean
            Get
                Return Me.ContainsKeyValue(item.KeyValue)
            End Get
        End Property


        Public ReadOnly Property Contains(key As IdentityKey) As Boolean
            Get
                Return Me.ContainsKeyValue(key.Value)
            End Get
        End Property

        Friend ReadOnly Property ContainsKeyValue(identityKeyValue As Int32) As Boolean
            Get
                Me.CheckDisposed

                Return _list.ContainsKey(identityKeyValue)
            End Get
        End Property


#End Region 'Indexers


#Region "Methods"

        ''' <summary>
        ''' Linear scan over the identities in use, considering only SemanticIdentity instances and
        ''' stopping at the first one whose source key matches. Cost grows with Count.
        ''' </summary>
        Friend Function ContainsSource(sourceKey As IdentificationSourceKey) As Boolean

            For Each identity As IdentityBase In Me

                Dim semantic As SemanticIdentity = TryCast(identity, SemanticIdentity)

                If semantic IsNot Nothing Then
                    If semantic.Source.Key = sourceKey Then
                        Return True
                    End If
                End If

            Next

            Return False

        End Function

#Region "Table assignments (Usage information)"

        ''' <summary>
        ''' Returns False and changes nothing if the identity already has a table assignment, even
        ''' when it is the same table. For example, assigning identity 7 to table 3 and then to
        ''' table 4 keeps table 3 and returns False the second time.
        ''' </summary>
        Friend Function AddUsedInTable(identity As IdentityBase, table As Table) As Boolean

            Me.CheckDisposed

            If _usedInTable.ContainsKey(identity.KeyValue) Then
                Return False
            Else
                _usedInTable.Add(identity.KeyValue, table.KeyValue)
            End If

            ' The identity may already be listed because of column usage, so the add is skipped
            ' rather than duplicated.
            If _list.ContainsKey(identity.KeyValue) Then
                Return True
            Else
                _list.Add(identity.KeyValue, identity)
                Return True
            End If

        End Function


        ''' <summary>
        ''' Removes the assignment only when the recorded table matches. If there is no assignment
        ''' or the table differs, it returns False and changes nothing.
        ''' </summary>
        Friend Function RemoveUsedInTable(identityKeyValue As Int32, tableKeyValue As Int32) As Boolean

            Dim usedTableKeyValue As Int32

            If _usedInTable.TryGetValue(identityKeyValue, usedTableKeyValue) Then
                If usedTableKeyValue = tableKeyValue Then
                    _usedInTable.Remove(identityKeyValue)
                Else
                    Return False
                End If
            Else
                Return False
            End If

            ' The identity stays listed while any column usage remains, keeping the list
            ' consistent with both usage dictionaries.
            If Not _usedInColumns.ContainsKey(identityKeyValue) Then
                _list.Remove(identityKeyValue)
            End If

            Return True

        End Function

        Public Function GetUsedInTable(key As String) As Table

            Me.CheckDisposed

            Dim referenceKey As Int32

            ' An unknown string key yields Nothing, the same result as an identity with no table
            ' assignment.
            If Not _model.Cube.Identities.TryGetKeyValue(key, referenceKey) Then
                Return Nothing
            End If

            Return Me.GetUsedInTableByKeyValue(referenceKey)
        End Function

        Public Function GetUsedInTable(identity As IdentityBase) As Table
            Me.CheckDisposed

            Return Me.GetUsedInTableByKeyValue(identity.KeyValue)
        End Function

        Public Function GetUsedInTable(key As IdentityKey) As Table
            Return Me.GetUsedInTableByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Returns Nothing in two cases: when no assignment is recorded, and when the model's
        ''' tables no longer resolve the recorded table key value.
        ''' </summary>
        Friend Function GetUsedInTableByKeyValue(identityKeyValue As Int32) As Table

            Me.CheckDisposed()

            Dim tableKeyValue As Int32

            If Not _usedInTable.TryGetValue(identityKeyValue, tableKeyValue) Then
                Return Nothing
            End If

            Dim table As Table = Nothing

            If Not _model.Tables.TryGetTable(tableKeyValue, table) Then
                Return Nothing
            Else
                Return table
            End If

        End Function

#End Region


#Region "Column assignments (Usage information)"

        ''' <summary>
        ''' Creates the table-key set on the first column usage. A second usage for the same
        ''' identity and table returns False, and the set, the list and the table assignment are
        ''' left unchanged.
        ''' </summary>
        Friend Function AddUsedInColumn(identity As IdentityBase, tableKeyValue As Int32) As Boolean

            Me.CheckDisposed

            Dim tableKeys As HashSet(Of Int32)

            If _usedInColumns.ContainsKey(identity.KeyValue) Then
                tableKeys = _usedInColumns(identity.KeyValue)
            Else
                tableKeys = New HashSet(Of Int32)
                _usedInColumns.Add(identity.KeyValue, tableKeys)
            End If

            If tableKeys.Contains(tableKeyValue) Then
                Return False
            Else
                tableKeys.Add(tableKeyValue)
            End If

            ' The identity may already be listed through a table assignment or an earlier column
            ' usage.
            If _list.ContainsKey(identity.KeyValue) Then
                Return True
            Else
                _list.Add(identity.KeyValue, identity)
                Return True
            End If

        End Function

        ''' <summary>
        ''' Example: identity 7 is used in columns of tables 1 and 2. Removing table 1 leaves {2},
        ''' so 7 stays listed. Removing table 2 empties the set and deletes the entry, and 7 leaves
        ''' the list only if it has no table assignment.
        ''' </summary>
        Friend Function RemoveUsedInColumn(identityKeyValue As Int32, tableKeyValue As Int32) As Boolean

            Me.CheckDisposed

            Dim tableKeys As HashSet(Of Int32)

            If _usedInColumns.ContainsKey(identityKeyValue) Then
                tableKeys = _usedInColumns(identityKeyValue)
            Else
                ' Both the unknown-identity case and the unknown-table case return False without
                ' side effects.
                Return False
            End If

            If tableKeys.Contains(tableKeyValue) Then
                tableKeys.Remove(tableKeyValue)
            Else
                Return False
            End If

            If tableKeys.Count = 0 Then

                _usedInColumns.Remove(identityKeyValue)

                If Not _usedInTable.ContainsKey(identityKeyValue) Then
                    _list.Remove(identityKeyValue)
                End If

            End If

            Return True
        End Function

        Public Function GetUsedInColumns(key As String) As Query.ColumnCollection

            Me.CheckDisposed

            Dim referenceKey As Int32

            ' Unlike the key-value path, an unknown string key returns Nothing here instead of an
            ' empty collection.
            If Not _model.Cube.Identities.TryGetKeyValue(key, referenceKey) Then
                Return Nothing
            End If

            Return Me.GetUsedInColumnsByKeyValue(referenceKey)
        End Function

        Public Function GetUsedInColumns(identity As IdentityBase) As Query.ColumnCollection
            Return Me.GetUsedInColumnsByKeyValue(identity.KeyValue)
        End Function

        Public Function GetUsedInColumns(key As IdentityKey) As Query.ColumnCollection
            Return Me.GetUsedInColumnsByKeyValue(key.Value)
        End Function


        ''' <summary>
        ''' Builds a fresh collection on every call by resolving each stored table key value through
        ''' Tables.Item, then finding that table's column by the identity key. Columns appear in the
        ''' set's enumeration order. With no column usage, the result is an empty collection, not
        ''' Nothing.
        ''' </summary>
        Friend Function GetUsedInColumnsByKeyValue(identityKeyValue As Int32) As Query.ColumnCollection

            Me.CheckDisposed

            If _usedInColumns.ContainsKey(identityKeyValue) Then

                Dim columns As New Query.ColumnCollection
                Dim column As ColumnBase

                For Each tableKeyValue In _usedInColumns(identityKeyValue)

                    Dim table As Table = _model.Tables.Item(tableKeyValue)

                    ' Relies on the table holding a column for this identity key, as
                    ' AddUsedInColumn recorded.
                    column = table.Columns(New IdentityKey(identityKeyValue))

                    columns.Add(column)

                Next

                Return columns
            Else
                Return New Query.ColumnCollection
            End If

        End Function


#End Region


#End Region 'Methods


#Region "IEnumerable"

        ''' <summary>
        ''' Enumerates the dictionary's values directly. Changing usage while enumerating, for
        ''' example by calling an add or remove method inside For Each, invalidates the enumerator,
        ''' as with any Dictionary.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of IdentityBase) Implements IEnumerable(Of IdentityBase).GetEnumerator

            Return _list.Values.GetEnumerator

        End Function


        ''' <summary>
        ''' Non-generic enumeration delegates to the generic enumerator, so both return the same
        ''' identities.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

#End Region 'IEnumerable


#Region "Clean Up"


        ''' <summary>
        ''' Safe to call repeatedly, because later calls return at once. It drops the model
        ''' reference, empties and releases all three dictionaries, then sets the flag that
        ''' CheckDisposed tests.
        ''' </summary>
        Friend Sub CleanUp()

            If Me.IsDisposed Then
                Return
            End If

            _model = Nothing

            _list.Clear()
            _list = Nothing

            _usedInTable.Clear()
            _usedInTable = Nothing

            _usedInColumns.Clear()
            _usedInColumns = Nothing

            _isDisposed = True
        End Sub


#End Region 'Clean Up

#Region "Error handling"

        ''' <summary>
        ''' Guards the members that call it, so use after CleanUp raises ObjectDisposedException
        ''' named with this type's full name.
        ''' </summary>
        Private Sub CheckDisposed()

            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If

        End Sub

#End Region 'Error handling


    End Class

End Namespace
