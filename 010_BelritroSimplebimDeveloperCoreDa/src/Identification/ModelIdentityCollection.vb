Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification

    ''' <summary>
    ''' <para>
    ''' The Model contains all five Collections of Identities. The cube contains the complete but disjunct set of
    ''' semantic objects of the building. But it has no knowledge about the relationship between Identity and their place
    ''' in the Model (where they are "used in") and no knowledge about the used in columns.
    ''' </para>
    ''' <para>
    ''' Additionally said in other way: Identities are a different layer of that presents the cube.
    ''' </para>
    ''' <para>
    ''' Some of the ideas behind:
    ''' In the DeveloperAddIn, each Model has all identities in its collection and only valid experts are assigned
    ''' In the ReportAPI, a Model has the valid identities (and even more means valid identities of the Collections)
    ''' After opening of that Model, they get frozen using the <see cref="Belritro.Simplebim.Developer.Core.DataCube.Query.VariableExpression.ToFrozenIdentity"></see>
    ''' so the values are the same as when saving the report, even when the file is highly modified and some
    ''' experts are deleted for example.
    ''' </para>
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class ModelIdentityCollection
        Implements IEnumerable(Of IdentityBase)

        ''' <summary>
        ''' the model, this collection belongs to
        ''' </summary>
        ''' <remarks></remarks>
        Private m_model As Model


        ''' <summary>
        ''' The identities that are used in the table collections
        ''' </summary>
        ''' <remarks></remarks>
        Private m_innerIdentities As Dictionary(Of Integer, IdentityBase)

        ''' <summary>
        ''' Maps an identity key value to the key value of the single table that uses it.
        ''' AddUsedInTable refuses a second table for the same identity, so each identity has at
        ''' most one entry here.
        ''' </summary>
        Private m_tableByIdentity As Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Maps an identity key value to the key values of the tables whose columns use it. The set
        ''' is never left empty: RemoveUsedInColumn drops the entry with its last table, and
        ''' RemoveUsedInTable relies on that when it tests ContainsKey.
        ''' </summary>
        Private m_columnsByIdentity As Dictionary(Of Integer, HashSet(Of Integer))

        Private m_isDisposed As Boolean

        ''' <summary>
        ''' Initializes the collection
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub New(ByVal model As Model)
            MyBase.New()

            Me.m_model = model
            Me.m_innerIdentities = New Dictionary(Of Integer, IdentityBase)()

            ' optimize reload (reason for introduction: a performance problem with ERDCDK-4415: re-opening a saved model causes EXPONENTIAL time loss with increasing number of tables 
            Me.m_tableByIdentity = New Dictionary(Of Integer, Integer)()
            Me.m_columnsByIdentity = New Dictionary(Of Integer, HashSet(Of Integer))()

        End Sub

#Region "Collection members"

        ''' <summary>
        ''' Gets the number of elements in the collection
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.m_innerIdentities.Count
            End Get
        End Property

#End Region


#Region "Lookup functions"

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As IdentityBase
            Get
                CheckDisposed()

                Dim index As Integer

                ' The text key is resolved through the cube, which knows every identity of the
                ' building, and the result is then looked up in this model's subset.
                If CType(Me.m_model.Cube, Cube).Identities.TryGetValue(key, index) Then
                    Return Me.ItemByKeyValue(index)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal key As IdentityKey) As IdentityBase
            Get
                Return Me.ItemByKeyValue(key.Value)
            End Get
        End Property

        Friend ReadOnly Property ItemByKeyValue(ByVal identityKeyValue As Integer) As IdentityBase
            Get
                ' The Dictionary indexer throws KeyNotFoundException for a key value that is not
                ' in this model. Item(String) therefore returns Nothing only when the cube does
                ' not know the text key.
                Return Me.m_innerIdentities(identityKeyValue)
            End Get
        End Property

        Public Overloads ReadOnly Property Contains(ByVal key As String) As Boolean
            Get
                Dim identity As IdentityBase = Nothing

                CheckDisposed()

                ' This overload of the cube lookup returns the identity itself. The answer still
                ' depends on whether its key value is held in this model.
                If CType(Me.m_model.Cube, Cube).Identities.TryGetValue(key, identity) Then
                    Return Me.Contains(identity.KeyValue)
                Else
                    Return False
                End If
            End Get
        End Property

        Public Overloads ReadOnly Property Contains(ByVal item As IdentityBase) As Boolean
            Get
                Return Me.Contains(item.KeyValue)
            End Get
        End Property

        Public Overloads ReadOnly Property Contains(ByVal key As IdentityKey) As Boolean
            Get
                Return Me.Contains(key.Value)
            End Get
        End Property

        Friend Overloads ReadOnly Property Contains(identityKeyValue As Integer) As Boolean
            Get
                CheckDisposed()
                Return Me.m_innerIdentities.ContainsKey(identityKeyValue)
            End Get
        End Property

        Friend Function ContainsSource(ByVal sourceKey As IdentificationSourceKey) As Boolean
            For Each identity As IdentityBase In Me
                ' Only semantic identities carry an identification source. All other identity
                ' kinds are skipped.
                If TypeOf identity IsNot SemanticIdentity Then
                    Continue For
                End If

                If CType(identity, SemanticIdentity).Source.Key = sourceKey Then
                    Return True
                End If
            Next

            Return False
        End Function

        Friend Function AddUsedInTable(ByVal identity As IdentityBase, ByVal table As Table) As Boolean
            CheckDisposed()

            ' Returns False for an identity that is already mapped, even to the same table. The
            ' first table registered keeps ownership.
            If Me.m_tableByIdentity.ContainsKey(identity.KeyValue) Then
                Return False
            Else
                Me.m_tableByIdentity.Add(identity.KeyValue, table.KeyValue)

            End If

            ' The identity may already be present through a column use. That still counts as a
            ' successful table registration.
            If Me.m_innerIdentities.ContainsKey(identity.KeyValue) Then
                Return True
            Else
                Me.m_innerIdentities.Add(identity.KeyValue, identity)

            End If

            Return True
        End Function

        Friend Function RemoveUsedInTable(ByVal identityKeyValue As Integer, ByVal tableKeyValue As Integer) As Boolean
            Dim currentTableKeyValue As Integer

            ' A release only counts when it comes from the table that registered the identity. A
            ' mismatched table key leaves both maps untouched and returns False.
            If Me.m_tableByIdentity.TryGetValue(identityKeyValue, currentTableKeyValue) AndAlso currentTableKeyValue = tableKeyValue Then
                Me.m_tableByIdentity.Remove(identityKeyValue)
            Else
                Return False
            End If

            If Me.m_columnsByIdentity.ContainsKey(identityKeyValue) Then
                Return True
            Else
                ' The identity leaves the collection only when neither map refers to it any more,
                ' so a column use keeps it alive after its table use is released, and the reverse.
                Me.m_innerIdentities.Remove(identityKeyValue)

            End If

            Return True
        End Function

#End Region


#Region "'Used in' functions"

        ''' <summary>
        ''' Returns the table, the identity is used in
        ''' </summary>
        ''' <param name="key">The key of the used in table</param>
        ''' <returns>The <see cref="Table"></see> of the identity or null if it is not used by any table</returns>
        ''' <remarks></remarks>
        Public Function GetUsedInTable(ByVal key As String) As Table
            Dim index As Integer

            CheckDisposed()

            If CType(Me.m_model.Cube, Cube).Identities.TryGetValue(key, index) Then
                Return Me.GetUsedInTableByKeyValue(index)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the table, the identity is used in
        ''' </summary>
        ''' <param name="identity">The identity for which you request the used in table</param>
        ''' <returns>the <see cref="Table"></see> of the identity or null if it is not used by any table</returns>
        ''' <remarks></remarks>
        Public Function GetUsedInTable(ByVal identity As IdentityBase) As Table
            CheckDisposed()
            Return Me.GetUsedInTableByKeyValue(identity.KeyValue)
        End Function

        ''' <summary>
        ''' Returns the Table where the identity is referred to
        ''' </summary>
        ''' <param name="key">The key that is referred</param>
        ''' <returns>The table that refers the key</returns>
        ''' <remarks></remarks>
        Public Function GetUsedInTable(ByVal key As IdentityKey) As Table
            Return Me.GetUsedInTableByKeyValue(key.Value)
        End Function

        Friend Function GetUsedInTableByKeyValue(ByVal identityKeyValue As Integer) As Table
            Dim result As Table
            Dim table As Table = Nothing
            Dim tableKeyValue As Integer

            CheckDisposed()

            If Me.m_tableByIdentity.TryGetValue(identityKeyValue, tableKeyValue) Then
                ' If the recorded table is no longer in the model, Nothing is returned, just as
                ' for an identity with no table use.
                If CType(Me.m_model.Tables, ModelTableCollection).TryGetValue(tableKeyValue, table) Then
                    result = table
                Else
                    result = Nothing
                End If
            Else
                result = Nothing
            End If

            Return result
        End Function

        Friend Function AddUsedInColumn(ByVal identity As IdentityBase, ByVal tableKeyValue As Integer) As Boolean
            Dim tableKeys As HashSet(Of Integer)

            CheckDisposed()

            If Me.m_columnsByIdentity.ContainsKey(identity.KeyValue) Then
                tableKeys = Me.m_columnsByIdentity(identity.KeyValue)
            Else
                tableKeys = New HashSet(Of Integer)()
                Me.m_columnsByIdentity.Add(identity.KeyValue, tableKeys)
            End If

            ' One entry per table, so a second registration of the same identity for the same
            ' table returns False and changes nothing.
            If tableKeys.Contains(tableKeyValue) Then
                Return False
            Else
                tableKeys.Add(tableKeyValue)

            End If

            ' The instance registered first is kept. The check is needed because Dictionary.Add
            ' throws on a duplicate key.
            If Me.m_innerIdentities.ContainsKey(identity.KeyValue) Then

            Else
                Me.m_innerIdentities.Add(identity.KeyValue, identity)

            End If

            Return True
        End Function

        Friend Function RemoveUsedInColumn(ByVal identityKeyValue As Integer, ByVal tableKeyValue As Integer) As Boolean
            Dim tableKeys As HashSet(Of Integer)

            CheckDisposed()

            If Me.m_columnsByIdentity.ContainsKey(identityKeyValue) Then
                tableKeys = Me.m_columnsByIdentity(identityKeyValue)
            Else
                Return False
            End If

            If tableKeys.Contains(tableKeyValue) Then
                tableKeys.Remove(tableKeyValue)
            Else
                Return False
            End If

            If tableKeys.Count > 0 Then
                Return True
            Else

            End If

            ' Dropping the emptied set is required, because RemoveUsedInTable treats any entry
            ' here as a live column use. Example: identity 7 has table 3 and column tables {3, 5}.
            ' Removing 3 and then 5 drops this entry, identity 7 stays for table 3, and
            ' RemoveUsedInTable(7, 3) then removes it.
            Me.m_columnsByIdentity.Remove(identityKeyValue)

            If Me.m_tableByIdentity.ContainsKey(identityKeyValue) Then
                Return True
            Else
                Me.m_innerIdentities.Remove(identityKeyValue)

            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the columns, the identity is included in.
        ''' </summary>
        ''' <param name="key">The key that is referred</param>
        ''' <returns>The columns that refered the key or null if the key is unknown</returns>
        ''' <remarks></remarks>
        Public Function GetUsedInColumns(ByVal key As String) As Query.ColumnCollection
            Dim index As Integer

            CheckDisposed()

            If CType(Me.m_model.Cube, Cube).Identities.TryGetValue(key, index) Then
                Return Me.GetUsedInColumnsByKeyValue(index)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the columns, the identity is included in.
        ''' </summary>
        ''' <param name="identity">The identity for which you request the used in column collection</param>
        ''' <returns>The columns that refered the key or an empty collection if the identity is not used by a column</returns>
        ''' <remarks></remarks>
        Public Function GetUsedInColumns(ByVal identity As IdentityBase) As Query.ColumnCollection
            Return Me.GetUsedInColumnsByKeyValue(identity.KeyValue)
        End Function

        ''' <summary>
        ''' Returns the columns, the identity is included in.
        ''' </summary>
        ''' <param name="key">The key that is referred</param>
        ''' <returns>The columns that refered the key or an empty collection if the identity is not used by a column</returns>
        ''' <remarks></remarks>
        Public Function GetUsedInColumns(ByVal key As IdentityKey) As Query.ColumnCollection
            Return Me.GetUsedInColumnsByKeyValue(key.Value)
        End Function

        Friend Function GetUsedInColumnsByKeyValue(ByVal identityKeyValue As Integer) As Query.ColumnCollection
            Dim result As Query.ColumnCollection
            Dim columns As Query.ColumnCollection
            Dim tableKeyValue As Integer
            Dim column As ColumnBase

            CheckDisposed()

            If Me.m_columnsByIdentity.ContainsKey(identityKeyValue) Then
                ' A new collection is built on every call, so callers may change it without
                ' affecting this collection.
                columns = New Query.ColumnCollection()

                For Each tableKeyValue In Me.m_columnsByIdentity(identityKeyValue)
                    ' Every recorded table key must still resolve in the model tables, and that
                    ' table must hold a column for this identity, or the indexer lookup fails.
                    column = CType(CType(Me.m_model.Tables, ModelTableCollection)(tableKeyValue).Columns(New IdentityKey(identityKeyValue)), ColumnBase)
                    columns.Add(column)
                Next

                result = columns
            Else
                ' An unused identity gives an empty collection. Only the text-key overload returns
                ' Nothing, and only for a key unknown to the cube.
                result = New Query.ColumnCollection()
            End If

            Return result
        End Function

#End Region

#Region "IEnumerable implementation"

        ''' <summary>
        ''' Gets the enumerator
        ''' </summary>
        ''' <returns>The enumerator for that collection</returns>
        ''' <remarks></remarks>
        Public Function GetEnumerator() As IEnumerator(Of IdentityBase) Implements IEnumerable(Of IdentityBase).GetEnumerator
            ' This enumerates the dictionary values directly. Adding or removing uses while
            ' enumerating changes the dictionary, which makes the enumerator throw
            ' InvalidOperationException.
            Return Me.m_innerIdentities.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' Gets the enumerator
        ''' </summary>
        ''' <returns>The enumerator for that collection</returns>
        ''' <remarks></remarks>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region


#Region "Disposing"

        ''' <summary>
        ''' Gets the information if the implementing object is disposed
        ''' </summary>
        ''' <returns>True, if that object is disposed</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me.m_isDisposed
            End Get
        End Property


        ''' <summary>
        ''' This method is to be run by the finalizer
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub DisposeInternal()
            ' Running this a second time does nothing. After it has run, every member that calls
            ' CheckDisposed throws ObjectDisposedException.
            If Me.IsDisposed Then Return

            ' Clearing before dropping the references also empties the maps for any holder of an
            ' enumerator taken earlier.
            Me.m_model = Nothing
            Me.m_innerIdentities.Clear()
            Me.m_innerIdentities = Nothing
            Me.m_tableByIdentity.Clear()
            Me.m_tableByIdentity = Nothing
            Me.m_columnsByIdentity.Clear()
            Me.m_columnsByIdentity = Nothing

            Me.m_isDisposed = True
        End Sub

        Private Sub CheckDisposed()
            If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

#End Region

    End Class

End Namespace
