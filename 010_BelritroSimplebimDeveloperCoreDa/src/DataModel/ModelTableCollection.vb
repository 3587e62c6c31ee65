' Holds a model's tables in a dictionary keyed by table key value, plus one dictionary of
' registered columns keyed by column key value. Every Add and AddMemoryStream overload resolves an
' identity through the cube and ends in one private Add. That method either returns the table
' already bound to the identity, or builds a FullAccessTable or MemoryStreamTable, stores it,
' records the identity use and raises the model's table-added event. Conversion swaps a table for
' one of the other type under the same key and tells every model view. The Load methods read a
' cube stream in a fixed order, LoadTable before LoadColumns and LoadRows before LoadCells,
' because each later step looks up what the earlier one created or mapped.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel
    ''' <summary>
    ''' Collection of <see cref="Table"/>.
    ''' </summary>
    Public NotInheritable Class ModelTableCollection
        Implements IEnumerable(Of Table)

#Region "Read only collection"
        ''' <summary>
        ''' ReadOnly collection containing Tables.
        ''' </summary>
        Public ReadOnly Property AsReadOnly As ObjectModel.ReadOnlyCollection(Of Table)
            Get
                ' A new list is filled on every call, so the result is a snapshot in dictionary
                ' enumeration order. Tables added or removed afterwards do not appear in a
                ' collection already returned.
                ThrowErrorIfDisposed()
                Dim listOfTables As New List(Of Table)
                For Each tcItem As KeyValuePair(Of Integer, Table) In _tables
                    listOfTables.Add(tcItem.Value)
                Next

                Return listOfTables.AsReadOnly
            End Get
        End Property

#End Region


#Region "Constructors, root elements"

        ''' <summary>
        ''' Set to True only at the end of DisposeRaw or Dispose and read through IsDisposed;
        ''' ThrowErrorIfDisposed turns it into an ObjectDisposedException.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' Friend, so only the owning assembly creates the collection. Both dictionaries start
        ''' empty, and the model is kept for its cube, its identity registry and its views.
        ''' </summary>
        Friend Sub New(model As Model)
            m_myModel = model
            _tables = New Dictionary(Of Integer, Table)
            _columns = New Dictionary(Of Integer, ColumnBase)

        End Sub

#End Region


#Region "Root elements"

        ''' <summary>
        ''' Returns model
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Model As Model
            Get
                ThrowErrorIfDisposed()
                Return m_myModel
            End Get
        End Property

        ''' <summary>
        ''' Returns Simplebim Cube context to which Model belongs.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Cube As Cube
            Get
                ThrowErrorIfDisposed()
                Return m_myModel.Cube
            End Get
        End Property

        ''' <summary>
        ''' Set to Nothing by both dispose paths, after which only members that check the disposed
        ''' flag first fail in a controlled way.
        ''' </summary>
        Private m_myModel As Model


#End Region


#Region "Add"

        ''' <summary>
        ''' Used by both conversions to put a replacement under the key of the table it replaces.
        ''' The replacement must report the same KeyValue as sender, otherwise an ArgumentException
        ''' is thrown before anything changes.
        ''' </summary>
        Private Sub CheckDuplicityAndAdd(sender As Table, table As Table)
            If sender.KeyValue = table.KeyValue Then


            Else
                Throw New ArgumentException(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.TableAlreadyExists)
            End If
            ' Indexer assignment overwrites the existing entry; Dictionary.Add would throw here
            ' because the key is already present.
            _tables(table.KeyValue) = table

            ' Views are updated only after the dictionary holds the new instance, so a view that
            ' looks the key up while handling the addition would get the replacement.
            For Each view As ModelView In m_myModel.ModelViews
                ' The view drops its table view of the key and makes one of the replacement.
                view.HandleTableKeyRemoved(table.Key)
                view.HandleTableAdded(table)
            Next
        End Sub

#Region "Adding items"

        ''' <summary>
        ''' Picks the public overload for the requested type; any other TableType throws
        ''' ArgumentException before a table is created. Example: TableType.MemoryStream goes to
        ''' AddMemoryStream(identity), then to the private Add with -1 for both the structure id and
        ''' the capacity.
        ''' </summary>
        Public Function Add(identity As IdentityBase, tableType As TableType) As Table
            Dim result As Table
            Select Case tableType
                Case TableType.FullAccess
                    result = Me.Add(identity)

                Case TableType.MemoryStream
                    result = Me.AddMemoryStream(identity)

                Case Else
                    Throw New ArgumentException(String.Format(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.ModelTableCollection_Add_UnsupportedTableType, tableType))
            End Select
            Return result
        End Function


        ''' <summary>
        ''' Passes -1, the value every overload here uses when the caller gives no column capacity.
        ''' </summary>
        Public Function Add(identityKey As String) As Table
            Return Me.Add(identityKey, -1)
        End Function

        Public Function Add(identityKey As String, initialColumnCapacity As Integer) As Table
            Dim result As Table
            ' When the cube's identities give Nothing for the string, the method returns Nothing
            ' and nothing is added or raised.
            Dim key As IdentityBase = m_myModel.Cube.Identities(identityKey)
            If key Is Nothing Then
                result = Nothing
            Else
                result = Me.Add(key, initialColumnCapacity)
            End If
            Return result
        End Function

        Public Function Add(identityKey As IdentityKey) As Table
            Return Me.Add(identityKey, -1)
        End Function

        ''' <summary>
        ''' Wraps the raw value in an IdentityKey; LoadTable uses this in export mode, where the
        ''' table gets a fresh key.
        ''' </summary>
        Friend Function Add(identityKeyValue As Integer) As Table
            Return Me.Add(New IdentityKey(identityKeyValue), -1)
        End Function

        ''' <summary>
        ''' Same resolve-then-add pattern as the string overload: an identity key unknown to the
        ''' cube gives Nothing, not an exception.
        ''' </summary>
        Public Function Add(identityKey As IdentityKey, initialColumnCapacity As Integer) As Table
            Dim result As Table
            Dim m_identity As IdentityBase
            m_identity = m_myModel.Cube.Identities(identityKey)
            If m_identity Is Nothing Then
                result = Nothing
            Else
                result = Me.Add(m_identity, initialColumnCapacity)
            End If
            Return result
        End Function

        ''' <summary>
        ''' The first -1 fills initialStructureId. Only the private integer overloads used by
        ''' LoadTable pass a stored table key there instead.
        ''' </summary>
        Public Function Add(identity As IdentityBase) As Table
            Return Me.Add(identity, -1, -1, TableType.FullAccess)
        End Function

        Public Function Add(identity As IdentityBase, initialColumnCapacity As Integer) As Table
            Return Me.Add(identity, -1, initialColumnCapacity, TableType.FullAccess)
        End Function

        ''' <summary>
        ''' Each AddMemoryStream overload mirrors an Add overload but ends in the private Add with
        ''' TableType.MemoryStream.
        ''' </summary>
        Public Function AddMemoryStream(identityKey As String) As MemoryStreamTable
            Return Me.AddMemoryStream(identityKey, -1)
        End Function

        Public Function AddMemoryStream(identityKey As IdentityKey) As MemoryStreamTable
            Return Me.AddMemoryStream(identityKey, -1)
        End Function

        Friend Function AddMemoryStream(identityKeyValue As Integer) As MemoryStreamTable
            Return Me.AddMemoryStream(New IdentityKey(identityKeyValue), -1)
        End Function


        ''' <summary>
        ''' The private Add may return a table that already uses the identity. If that table is a
        ''' FullAccessTable, this CType throws InvalidCastException.
        ''' </summary>
        Public Function AddMemoryStream(identity As IdentityBase) As MemoryStreamTable
            Return CType(Me.Add(identity, -1, -1, TableType.MemoryStream), MemoryStreamTable)
        End Function

        ''' <summary>
        ''' Unknown string keys give Nothing, as in the matching Add overload.
        ''' </summary>
        Public Function AddMemoryStream(identityKey As String, initialColumnCapacity As Integer) As MemoryStreamTable
            Dim result As MemoryStreamTable
            Dim key As IdentityBase
            key = m_myModel.Cube.Identities(identityKey)
            If key Is Nothing Then
                result = Nothing
            Else
                result = Me.AddMemoryStream(key, initialColumnCapacity)
            End If
            Return result
        End Function

        Public Function AddMemoryStream(identityKey As IdentityKey, initialColumnCapacity As Integer) As MemoryStreamTable
            Dim result As MemoryStreamTable
            Dim m_identity As IdentityBase
            m_identity = m_myModel.Cube.Identities(identityKey)
            If m_identity Is Nothing Then
                result = Nothing
            Else
                result = Me.AddMemoryStream(m_identity, initialColumnCapacity)
            End If
            Return result
        End Function

        ''' <summary>
        ''' The caller's capacity goes into the third argument, and the structure id stays -1.
        ''' </summary>
        Public Function AddMemoryStream(identity As IdentityBase, initialColumnCapacity As Integer) As MemoryStreamTable
            Return CType(Me.Add(identity, -1, initialColumnCapacity, TableType.MemoryStream), MemoryStreamTable)
        End Function

#End Region


#Region "Private Adding functions"

        ''' <summary>
        ''' Used when loading outside export mode: initialStructureId carries the table key read
        ''' from the stream, so the new table is asked to use that key.
        ''' </summary>
        Private Function Add(identitySourceKey As Integer, initialStructureId As Integer, initialColumnCapacity As Integer) As Table
            Dim result As Table
            Dim m_key As IdentityBase
            m_key = m_myModel.Cube.Identities(identitySourceKey)
            If m_key Is Nothing Then
                result = Nothing
            Else
                result = Me.Add(m_key, initialStructureId, initialColumnCapacity, TableType.FullAccess)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Memory-stream twin of the integer overload above; returns Nothing when the cube has no
        ''' identity for the key.
        ''' </summary>
        Private Function AddMemoryStream(identitySourceKey As Integer, initialStructureId As Integer, initialColumnCapacity As Integer) As MemoryStreamTable
            Dim m_identity As IdentityBase = m_myModel.Cube.Identities(identitySourceKey)
            If m_identity Is Nothing Then
                Return Nothing
            End If

            Return CType(Me.Add(m_identity, initialStructureId, initialColumnCapacity, TableType.MemoryStream), MemoryStreamTable)
        End Function

        ''' <summary>
        ''' Private function to add a new table.
        ''' </summary>
        ''' <param name="identity">IdentityKey or instance of descendant (TableCategory)</param>
        ''' <param name="initialColumnCapacity">initial value of EmptyColumnsCapacity</param>
        ''' <returns>Newly created instance, or the table that already uses the identity</returns>
        Private Function Add(identity As IdentityBase, initialStructureId As Integer, initialColumnCapacity As Integer, tableType As TableType) As Table
            Dim result As Table
            Dim m_table As Table = Nothing
            ' The disposed check sits here, so every overload that ends in this method is checked.
            ' Overloads that resolve a key through m_myModel.Cube do that lookup first.
            ThrowErrorIfDisposed()
            ' One table per identity: if the model's registry already binds the identity, that
            ' table is returned unchanged. No table is built, no event is raised, and tableType
            ' and the capacity are ignored. Example: Add(X, MemoryStream) while X belongs to a
            ' FullAccessTable returns that FullAccessTable.
            m_table = m_myModel.Identities.GetUsedInTable(identity)

            If m_table IsNot Nothing Then
                Application.ReportWarning(String.Format("", m_table.Name))
                result = m_table
                Return result
            End If

            ' The concrete table is built with the model and both initial values; any TableType
            ' other than the two listed throws ArgumentException naming the identity and the type.
            Select Case tableType
                Case TableType.FullAccess
                    m_table = New FullAccessTable(identity, Me.m_myModel, initialStructureId, initialColumnCapacity)
                Case TableType.MemoryStream
                    m_table = New MemoryStreamTable(identity, Me.m_myModel, initialStructureId, initialColumnCapacity)
                Case Else
                    Dim errorText As String = String.Format(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.Add_TypeOfTableDoesNotCorrespondToDefaultTableType,
                        identity.Name,
                        tableType.ToString)
                    Throw New ArgumentException(errorText)
            End Select

            ' Order matters: the dictionary entry and the identity binding both exist before the
            ' event fires, so handlers can find the new table by key and by identity.
            ' Dictionary.Add throws if the key value is already stored.
            _tables.Add(m_table.KeyValue, m_table)
            m_myModel.Identities.AddUsedInTable(identity, m_table)
            m_myModel.RaiseTableAdded(m_table)
            result = m_table
            Return result
        End Function

#End Region


#End Region


#Region "Count"

        ''' <summary>
        ''' Reads the dictionary directly, with no disposed check.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return _tables.Count
            End Get
        End Property

#End Region


#Region "Item"

#Region "ItemByName"
        ''' <summary>
        ''' Resolves the name through the model's identity registry, then confirms that the table
        ''' found is still in this collection's dictionary. A registry entry without a dictionary
        ''' entry gives False.
        ''' </summary>
        Public ReadOnly Property Contains(identitySourceKey As String) As Boolean
            Get
                ThrowErrorIfDisposed()
                Dim table As Table = m_myModel.Identities.GetUsedInTable(identitySourceKey)
                If table IsNot Nothing Then
                    Return _tables.ContainsKey(table.KeyValue)
                End If
                Return False
            End Get
        End Property

#End Region


#Region "ItemByKey"

        ''' <summary>
        ''' Checks the dictionary only; the identity registry is not consulted.
        ''' </summary>
        Public ReadOnly Property Contains(key As TableKey) As Boolean
            Get
                ThrowErrorIfDisposed()
                Return _tables.ContainsKey(key.Value)
            End Get
        End Property

#End Region


#Region "ItemsByIdentifier"

        ''' <summary>
        ''' Same two-step check as the string overload, starting from an identity object.
        ''' </summary>
        Public ReadOnly Property Contains(Identity As IdentityBase) As Boolean
            Get
                ThrowErrorIfDisposed()
                Dim table As Table = m_myModel.Identities.GetUsedInTable(Identity)
                If table IsNot Nothing Then
                    Return _tables.ContainsKey(table.KeyValue)
                Else
                    Return False
                End If
            End Get
        End Property


#End Region


#Region "Get Items"

        ''' <summary>
        ''' Answers from the model's identity registry alone, without the dictionary check that
        ''' Contains makes.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As Table
            Get
                ThrowErrorIfDisposed()
                Return m_myModel.Identities.GetUsedInTable(key)
            End Get
        End Property

        Default Public ReadOnly Property Item(Identity As IdentityBase) As Table
            Get
                ThrowErrorIfDisposed()
                Return m_myModel.Identities.GetUsedInTable(Identity)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As IdentityKey) As Table
            Get
                ThrowErrorIfDisposed()
                Return m_myModel.Identities.GetUsedInTable(key)
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the integer indexer, which performs the disposed check.
        ''' </summary>
        Default Public ReadOnly Property Item(key As TableKey) As Table
            Get
                Return Me.Item(key.Value)
            End Get
        End Property


        ''' <summary>
        ''' The local named key holds the table found; an unknown key value gives Nothing rather
        ''' than an exception.
        ''' </summary>
        Default Friend ReadOnly Property Item(tableKeyValue As Integer) As Table
            Get
                Dim result As Table
                Dim key As Table = Nothing
                ThrowErrorIfDisposed()
                If _tables.TryGetValue(tableKeyValue, key) Then
                    result = key
                Else
                    result = Nothing
                End If
                Return result
            End Get
        End Property

#End Region

#End Region


#Region "NoReference Removal"
        ''' <summary>
        ''' This method never touches _tables itself; it disposes the table found and returns True,
        ''' or returns False when the key is unknown.
        ''' </summary>
        Public Function Remove(key As TableKey) As Boolean
            Dim table As Table = Nothing
            ThrowErrorIfDisposed()
            If Not Me.TryGetTable(key, table) Then
                Return False
            End If

            table.Dispose()
            Return True
        End Function


        ''' <summary>
        ''' Two passes: every table found is put into the delete queue before any of them is
        ''' disposed. The result is True if at least one key matched, and False for an empty
        ''' sequence or no matches.
        ''' </summary>
        Public Function Remove(keys As IEnumerable(Of TableKey)) As Boolean
            Dim table As Table = Nothing
            ThrowErrorIfDisposed()
            Dim tablesToRemove As List(Of Table) = New List(Of Table)
            Dim result As Boolean
            For Each key As TableKey In keys
                If Me.TryGetTable(key, table) Then
                    table.PutIntoDeleteQueue()
                    tablesToRemove.Add(table)
                End If
            Next

            ' Goes through Remove(TableKey), so each table is looked up again by key before being
            ' disposed.
            For Each table In tablesToRemove
                Me.Remove(table.Key)
                result = True
            Next

            Return result

        End Function
#End Region


#Region "Clear"

        ''' <summary>
        ''' Tables are copied out and queued first, then disposed from the copy, so disposal never
        ''' runs while the dictionary is being enumerated. A Dictionary changed during enumeration
        ''' makes the enumerator throw.
        ''' </summary>
        Public Sub Clear()
            Dim temp As List(Of Table)
            ThrowErrorIfDisposed()
            temp = New List(Of Table)
            For Each m_table As Table In Me
                temp.Add(m_table)
                m_table.PutIntoDeleteQueue()
            Next
            For Each m_table As Table In temp
                m_table.Dispose()
            Next
        End Sub

#End Region


#Region "Root Remove"

        ''' <summary>
        ''' Drops only the dictionary entry: no disposal, no identity registry change, no event. A
        ''' key that is not present is ignored by Dictionary.Remove.
        ''' </summary>
        Friend Sub Remove(table As Table)
            _tables.Remove(table.KeyValue)
        End Sub

#End Region


#Region "Purge"
        ''' <summary>
        ''' Removes every table with no columns, and every table that has columns but no rows. With
        ''' purgeColumns, Columns.Purge runs first, so a table whose columns are all purged is
        ''' removed too. Example: 3 columns and 0 rows is removed, 3 columns and 5 rows is kept, 0
        ''' columns is removed whatever the row count.
        ''' </summary>
        Public Sub Purge(purgeColumns As Boolean)
            Dim m_table As Table
            Dim tablesForRemoveFromTableCollection As List(Of TableKey) = New List(Of TableKey)
            For Each tableCollectionItem As KeyValuePair(Of Integer, Table) In _tables
                m_table = tableCollectionItem.Value

                If purgeColumns Then
                    m_table.Columns.Purge()
                End If

                If m_table.Columns.Count = 0 Then
                    'a table without columns is removed
                Else
                    If m_table.Rows.Count = 0 Then
                        'we can remove such table
                    Else
                        'not remove
                        Continue For
                    End If
                End If
                tablesForRemoveFromTableCollection.Add(m_table.Key)
            Next

            ' Keys are collected during the loop and removed afterwards, because Remove disposes
            ' tables while _tables is being enumerated above.
            For Each t As TableKey In tablesForRemoveFromTableCollection
                Me.Remove(t)
            Next

        End Sub

#End Region


#Region "Convert To"

        ''' <summary>
        ''' Check whether argument item can be converted to argument newType.
        ''' </summary>
        ''' <param name="item">Item for which convertion shall be tested.</param>
        ''' <param name="newType">new type</param>
        ''' <returns>True if convertion is possible. In other way false. Already converted items cannot be converted.</returns>
        Public Function CanConvertTo(item As Table, newType As TableType) As Boolean
            ' Returns False when the table already has the target type, True for FullAccess or
            ' MemoryStream, and False for any other type. Null input and the owning model are not
            ' checked here.
            Dim result As Boolean
            If item.TableType = newType Then
                Return False
            End If

            Select Case newType
                Case TableType.FullAccess
                    result = True

                Case TableType.MemoryStream
                    result = True

                Case Else
                    result = False
            End Select
            Return result

        End Function
        ''' <summary>
        ''' Already converted item does not throw error, just exit function and return the same instance. Arguments of unsupported TableType throw ArgumentException error.
        ''' </summary>
        ''' <param name="item">item to be converted</param>
        ''' <param name="newType">new TableType</param>
        ''' <returns></returns>
        Public Function ConvertTo(item As Table, newType As TableType) As Table
            ' A table already of the target type is returned as the same instance and no view is
            ' told. The conversion methods below do the work, and unsupported types throw
            ' ArgumentException naming newType.
            Dim result As Table
            If item.TableType = newType Then
                Return item
            End If
            Select Case newType
                Case TableType.FullAccess
                    result = Me.ConvertToFullAccess(item)
                Case TableType.MemoryStream
                    result = Me.ConvertToMemoryStream(item)
                Case Else
                    Throw New ArgumentException(String.Format(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.Convert_ModelTableCollection_UnsupportedTableType,
                        newType),
                        Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.Param_newType)

            End Select
            Return result
        End Function

        ''' <summary>
        ''' Rejects Nothing with ArgumentNullException and a table from another model (compared by
        ''' Model.Key) with ArgumentException. A FullAccessTable is returned as is. Any other table
        ''' is copied into a new FullAccessTable that replaces it under the same key.
        ''' </summary>
        Public Function ConvertToFullAccess(item As Table) As FullAccessTable
            Dim result As FullAccessTable
            Dim newTable As FullAccessTable
            If item Is Nothing Then
                Throw New ArgumentNullException(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.Param_item, Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.ConvertToFullAccess_CannotBeNothing)
            End If

            If item.Model.Key <> m_myModel.Key Then
                Throw New ArgumentException(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.ConvertToFullAccess_CannotBeFromDifferentModel)
            End If

            If TypeOf item Is FullAccessTable Then
                result = CType(item, FullAccessTable)
                GoTo ExitFunction
            Else
                newTable = New FullAccessTable(item)
            End If

            ' If the copy reports a different KeyValue, this throws and item stays in the
            ' collection, not disposed.
            CheckDuplicityAndAdd(item, newTable)

            ' The original is released only after the replacement is stored and every view has
            ' been told, so the key always maps to a live table.
            item.DisposeCopy()
            result = newTable

ExitFunction:
            Return result
        End Function


        ''' <summary>
        ''' Same flow as ConvertToFullAccess: Nothing throws, a MemoryStreamTable is returned as is,
        ''' and any other table is copied, swapped in under its key, and then released through
        ''' DisposeCopy.
        ''' </summary>
        Public Function ConvertToMemoryStream(item As Table) As MemoryStreamTable
            Dim result As MemoryStreamTable
            Dim newTable As MemoryStreamTable
            If item Is Nothing Then
                Throw New ArgumentNullException(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.Param_item, Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.ExceptionsEnglish.ConvertToFullAccess_CannotBeNothing)
            End If

            If TypeOf item Is MemoryStreamTable Then
                result = CType(item, MemoryStreamTable)
                GoTo ExitFunction

            Else
                newTable = New MemoryStreamTable(item)
            End If


            CheckDuplicityAndAdd(item, newTable)

            item.DisposeCopy()
            result = newTable

ExitFunction:
            Return result
        End Function

#End Region


#Region "TryGetItem"

#Region "ByName"

        ''' <summary>
        ''' On a miss, item is not assigned, so the caller's earlier value stays in it. The TableKey
        ''' and integer overloads set it to Nothing instead.
        ''' </summary>
        Public Function TryGetTable(key As String, ByRef item As Table) As Boolean
            Dim result As Boolean
            Dim m_table As Table
            ThrowErrorIfDisposed()
            m_table = Me.Item(key)
            If m_table IsNot Nothing Then
                item = m_table
                result = True
                GoTo ExitFunction
            End If

            result = False
ExitFunction:
            Return result
        End Function


#End Region


#Region "TryGetItem"


        ''' <summary>
        ''' The integer overload uses Dictionary.TryGetValue, which sets item to Nothing when the
        ''' key is missing.
        ''' </summary>
        Public Function TryGetTable(key As TableKey, ByRef item As Table) As Boolean
            ThrowErrorIfDisposed()
            Return TryGetTable(key.Value, item)
        End Function

        ''' <summary>
        ''' Friend and without a disposed check; it reads the dictionary directly.
        ''' </summary>
        Friend Function TryGetTable(tableKeyValue As Integer, ByRef item As Table) As Boolean
            Return _tables.TryGetValue(tableKeyValue, item)
        End Function


#End Region


#Region "ByIdentifier"

        ''' <summary>
        ''' Looks the table up through the identity registry via Item; item is left unchanged when
        ''' nothing is found.
        ''' </summary>
        Public Function TryGetTable(tableIdentity As IdentityBase, ByRef item As Table) As Boolean
            Dim result As Boolean
            Dim m_table As Table
            ThrowErrorIfDisposed()
            m_table = Me.Item(tableIdentity)
            If m_table IsNot Nothing Then
                item = m_table
                result = True
            Else
                result = False
            End If
            Return result
        End Function

#End Region

#End Region


#Region "TryGetItem for column"

        ''' <summary>
        ''' Friend lookup in the column registry without a disposed check.
        ''' </summary>
        Friend Function TryGetColumn(key As Integer, ByRef item As ColumnBase) As Boolean
            Return _columns.TryGetValue(key, item)
        End Function

#End Region


#Region "TryGetItem for column"

        ''' <summary>
        ''' Public counterpart taking a ColumnKey; it checks disposal before reading the column
        ''' registry.
        ''' </summary>
        Public Function TryGetColumn(key As ColumnKey, ByRef item As ColumnBase) As Boolean
            ThrowErrorIfDisposed()
            Return _columns.TryGetValue(key.Value, item)
        End Function

#End Region


#Region "Columns collection"
        ''' <summary>
        ''' One dictionary for the whole collection, so a column key value identifies one column
        ''' among all registered columns.
        ''' </summary>
        Private _columns As Dictionary(Of Int32, ColumnBase)
        ''' <summary>
        ''' Indexer assignment: a later registration with the same key value replaces the earlier
        ''' column.
        ''' </summary>
        Friend Sub RegisterForUseColumn(column As ColumnBase)
            _columns(column.KeyValue) = column
        End Sub


        ''' <summary>
        ''' Keeps the first registration: a second column with an existing key value is ignored
        ''' rather than replacing it.
        ''' </summary>
        Friend Sub RegisterForUseNotLockedColumn(column As ColumnBase)
            If Not _columns.ContainsKey(column.KeyValue) Then
                _columns.Add(column.KeyValue, column)
            End If
        End Sub

        ''' <summary>
        ''' Dictionary.Remove does nothing for a key value that is not registered.
        ''' </summary>
        Friend Sub UnregisterFromUse(column As ColumnBase)
            _columns.Remove(column.KeyValue)
        End Sub

        Friend Sub DeregisterNotLockedColumn(column As ColumnBase)
            If _columns.ContainsKey(column.KeyValue) Then
                _columns.Remove(column.KeyValue)
            End If
        End Sub
#End Region

#Region "Tables collection"

        ''' <summary>
        ''' Keyed by each table's KeyValue. Entries come from the private Add (Dictionary.Add,
        ''' throws on duplicates) or from CheckDuplicityAndAdd (overwrite of the same key).
        ''' </summary>
        Private _tables As Dictionary(Of Int32, Table)

#End Region

#Region "IEnumerable(Of TableItem) Members"

        ''' <summary>
        ''' Enumerates the live dictionary values. Clear, Purge and Remove(keys) collect tables
        ''' first because changing the dictionary mid-enumeration throws.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return _tables.Values.GetEnumerator()
        End Function


#End Region


#Region "IEnumerable Members"

        ''' <summary>
        ''' The non-generic enumerator delegates to the generic one, so both enumerate the same
        ''' values.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function 'IEnumerable.GetEnumerator

#End Region

#Region "IDisposable Members"

        ''' <summary>
        ''' Returns at once if already disposed. Clear runs first and calls ThrowErrorIfDisposed, so
        ''' the flag can only be set at the end. _tables is left in place, while the column registry
        ''' and model are released.
        ''' </summary>
        Friend Sub DisposeRaw()
            If IsDisposed Then
                Exit Sub
            End If

            Clear()

            _columns = Nothing

            m_myModel = Nothing

            _disposed = True
        End Sub


        ''' <summary>
        ''' Calls DisposeAll on every table, then empties and releases both dictionaries and the
        ''' model before setting the flag. It does not first check IsDisposed.
        ''' </summary>
        Friend Overloads Sub Dispose()
            For Each table As Table In Me
                table.DisposeAll()
            Next
            _tables.Clear()
            _tables = Nothing
            _columns.Clear()
            _columns = Nothing
            m_myModel = Nothing
            _disposed = True
        End Sub

        ''' <summary>
        ''' Does not throw itself, so callers can test state after disposal.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

#End Region


#Region "Check delete"

        ''' <summary>
        ''' Reports the runtime type's full name in the ObjectDisposedException.
        ''' </summary>
        Private Sub ThrowErrorIfDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region


#Region "Load from file"

        ''' <summary>
        ''' Stream layout: table key, identity key, table type byte, AllowReferencedBy, member
        ''' identity count and keys, classification count and keys. Version67, Version79 and
        ''' Version80 then have a flag and a 2D appearance string; every format ends with a flag and
        ''' a 3D appearance string. Fields must be read in exactly this order, or later reads go out
        ''' of step.
        ''' </summary>
        Friend Sub LoadTable(reader As StreamSectionReader, saveMode As Cube.SaveFormat, isExportMode As Boolean)
            Dim tableKeyValue As Integer
            Dim identityKeyValue As Integer
            Dim memberIdentityKeyValue As Integer
            Dim classificationKeyValue As Integer
            Dim table As Table
            Dim tableType As TableType
            Dim i As Integer
            Dim modelCube As Cube

            table = Nothing
            modelCube = m_myModel.Cube
            tableKeyValue = reader.ReadInt32()
            identityKeyValue = reader.ReadInt32()
            ' Identity keys in the stream are translated through the cube before use, here and for
            ' every member identity below.
            identityKeyValue = modelCube.TranslateIdentityKey(identityKeyValue)
            tableType = CType(reader.ReadByte(), TableType)

            ' Export mode builds the table with a fresh key. Otherwise the stored key is passed as
            ' initialStructureId. Both paths record stored-to-actual key mappings that LoadColumns
            ' reads back through the one-argument MapTableKey.
            If isExportMode Then
                table = Nothing
                Select Case tableType
                    Case TableType.FullAccess
                        table = Me.Add(identityKeyValue)
                    Case TableType.MemoryStream
                        table = Me.AddMemoryStream(identityKeyValue)
                End Select
                modelCube.MapTableKey(tableKeyValue, table.KeyValue)
            Else
                Select Case tableType
                    Case TableType.FullAccess
                        table = Me.Add(identityKeyValue, tableKeyValue, -1)
                    Case TableType.MemoryStream
                        table = Me.AddMemoryStream(identityKeyValue, tableKeyValue, -1)
                End Select
                modelCube.MapTableKey(tableKeyValue, table.KeyValue)
            End If

            table.AllowReferencedBy = reader.ReadBoolean()

            ' The upper bound of a VB For loop is evaluated once, so the count is read a single
            ' time before the member keys; a count of 0 reads nothing more.
            For i = 1 To reader.ReadInt32()
                memberIdentityKeyValue = reader.ReadInt32()
                memberIdentityKeyValue = modelCube.TranslateIdentityKey(memberIdentityKeyValue)
                table.Identities.Add(memberIdentityKeyValue)
            Next

            For i = 1 To reader.ReadInt32()
                classificationKeyValue = reader.ReadInt32()
                classificationKeyValue = modelCube.TranslateClassificationKey(classificationKeyValue)
                table.Classifications.addInternal(classificationKeyValue)
            Next

            ' Only these three formats contain the 2D appearance flag. Other formats go straight
            ' to the 3D flag.
            Select Case saveMode
                Case Cube.SaveFormat.Version67, Cube.SaveFormat.Version79, Cube.SaveFormat.Version80
                    If reader.ReadBoolean() Then
                        table.SetAppearance2DOverride(reader.ReadString())
                    End If
            End Select

            If reader.ReadBoolean() Then
                table.SetAppearance3DOverride(reader.ReadString())
            End If
        End Sub

        ''' <summary>
        ''' Variant for streams whose table records carry no type byte: the type comes from
        ''' tableTypes, keyed by the stored table key, and defaults to FullAccess when absent. There
        ''' is no 2D appearance field in this layout.
        ''' </summary>
        Friend Sub LoadTable(reader As StreamSectionReader, isExportMode As Boolean, tableTypes As Dictionary(Of Integer, TableType), sectionName As String)
            Dim tableKeyValue As Integer
            Dim identityKeyValue As Integer
            Dim memberIdentityKeyValue As Integer
            Dim classificationKeyValue As Integer
            Dim table As Table = Nothing
            Dim tableType As TableType
            Dim i As Integer
            Dim modelCube As Cube = m_myModel.Cube

            tableKeyValue = reader.ReadInt32()
            ' Example: a stored table key 5 missing from tableTypes is loaded as a
            ' FullAccessTable.
            If Not tableTypes.TryGetValue(tableKeyValue, tableType) Then
                tableType = TableType.FullAccess
            End If

            identityKeyValue = reader.ReadInt32()
            identityKeyValue = modelCube.TranslateIdentityKey(identityKeyValue)

            If isExportMode Then
                table = Nothing
                Select Case tableType
                    Case TableType.FullAccess
                        table = Me.Add(identityKeyValue)
                    Case TableType.MemoryStream
                        table = Me.AddMemoryStream(identityKeyValue)
                End Select
                modelCube.MapTableKey(tableKeyValue, table.KeyValue)
            Else
                Select Case tableType
                    Case TableType.FullAccess
                        table = Me.Add(identityKeyValue, tableKeyValue, -1)
                    Case TableType.MemoryStream
                        table = Me.AddMemoryStream(identityKeyValue, tableKeyValue, -1)
                End Select
                modelCube.MapTableKey(tableKeyValue, table.KeyValue)
            End If

            table.AllowReferencedBy = reader.ReadBoolean()

            For i = 1 To reader.ReadInt32()
                memberIdentityKeyValue = reader.ReadInt32()
                memberIdentityKeyValue = modelCube.TranslateIdentityKey(memberIdentityKeyValue)
                table.Identities.Add(memberIdentityKeyValue)
            Next

            For i = 1 To reader.ReadInt32()
                classificationKeyValue = reader.ReadInt32()
                classificationKeyValue = modelCube.TranslateClassificationKey(classificationKeyValue)
                table.Classifications.addInternal(classificationKeyValue)
            Next

            If reader.ReadBoolean() Then
                table.SetAppearance3DOverride(reader.ReadString())
            End If
        End Sub


        ''' <summary>
        ''' Layout per section: table key, column count, then for each column its key, identity key,
        ''' kind byte, a payload that depends on the kind, member identities and classifications. In
        ''' export mode the table key is mapped through the one-argument MapTableKey, so LoadTable
        ''' must have recorded that mapping.
        ''' </summary>
        Friend Sub LoadColumns(reader As StreamSectionReader, isExportMode As Boolean)
            Dim tableKeyValue As Integer
            Dim table As Table
            Dim identityKeyValue As Integer
            Dim memberIdentityKeyValue As Integer
            Dim referencedIdentityKeyValue As Integer
            Dim classificationKeyValue As Integer
            Dim referencedColumnIdentityKeyValue As Integer
            Dim columnClassificationKeyValue As Integer
            Dim i As Integer
            Dim j As Integer
            Dim columnKeyValue As Integer
            Dim columnKind As Byte
            Dim valueColumnType As ColumnType
            Dim columnAggregation As AggregationType
            Dim identity As IdentityBase
            Dim referencedIdentity As IdentityBase
            Dim classification As ClassificationBase
            Dim referencedColumnIdentity As IdentityBase
            Dim unitName As String
            Dim columnUnitType As UnitType
            Dim unitDefinition As UnitDefinitionBase
            Dim column As ColumnBase
            Dim columnCount As Integer
            Dim referenceKind As ReferencedByColumnType
            Dim modelCube As Cube

            column = Nothing
            modelCube = m_myModel.Cube
            tableKeyValue = reader.ReadInt32()
            If isExportMode Then
                tableKeyValue = modelCube.MapTableKey(tableKeyValue)
            End If
            table = Me.Item(tableKeyValue)
            columnCount = reader.ReadInt32()
            ' The capacity is set from the stored count before any column is added.
            table.SetInitialColumnCapacity(columnCount)

            For i = 1 To columnCount
                columnKeyValue = reader.ReadInt32()

                identityKeyValue = reader.ReadInt32()
                identityKeyValue = modelCube.TranslateIdentityKey(identityKeyValue)
                identity = modelCube.Identities(identityKeyValue)

                ' Three kind values are accepted, and each calls reader.Validate with the kind's
                ' text before reading its payload. Any other value goes to
                ' ThrowUnsupportedVersion.
                columnKind = reader.ReadByte()
                Select Case columnKind
                    ' Reads aggregation, then unit type, in stream order. Export mode adds a
                    ' column with a new key and maps stored to new; otherwise
                    ' AddMeasureValueColumn is given the stored key.
                    Case 22
                        reader.Validate(columnKind.ToString())
                        columnAggregation = CType(reader.ReadInt32(), AggregationType)
                        columnUnitType = CType(reader.ReadInt32(), UnitType)
                        If isExportMode Then
                            column = table.Columns.Add(identity, columnUnitType, columnAggregation)
                            modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                        Else
                            column = table.Columns.AddMeasureValueColumn(identity, columnUnitType, columnAggregation, columnKeyValue)
                        End If

                        ' An empty or null unit name leaves the column's unit untouched.
                        ' UnitType.Other builds an OtherUnit from the name; most types resolve the
                        ' name through Application.UnitUtility.GetUnitDefinition.
                        unitName = reader.ReadString()
                        If Not String.IsNullOrEmpty(unitName) Then
                            unitDefinition = Nothing
                            If columnUnitType = UnitType.Other Then
                                unitDefinition = New OtherUnit(unitName)
                            ElseIf columnUnitType = UnitType.SoundPressure Then
                                If unitName = "" Then
                                    unitDefinition = New SoundPressureUnit(SoundPressureUnitName.Unknown)
                                End If
                            Else
                                unitDefinition = Application.UnitUtility.GetUnitDefinition(unitName)
                            End If

                            ' If the resolved unit belongs to a different unit type, the column's
                            ' type is switched first so the override matches it. Example: a column
                            ' loaded with one UnitType whose name resolves to another gets
                            ' SetNewTypeForReplacedMeasure, then SetUnitOverride.
                            If unitDefinition IsNot Nothing Then
                                If CType(column, MeasureValueColumnBase).UnitType <> unitDefinition.UnitType Then
                                    CType(column, MeasureValueColumnBase).SetNewTypeForReplacedMeasure(unitDefinition.UnitType)
                                End If
                                CType(column, MeasureValueColumnBase).SetUnitOverride(unitDefinition)
                            End If
                        End If

                    ' Reads column type, then aggregation, in stream order; key handling follows
                    ' the same export and stored-key split as the branch above.
                    Case 21
                        reader.Validate(columnKind.ToString())
                        valueColumnType = CType(reader.ReadInt32(), ColumnType)
                        columnAggregation = CType(reader.ReadInt32(), AggregationType)
                        If isExportMode Then
                            column = table.Columns.Add(identity, valueColumnType, columnAggregation)
                            modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                        Else
                            column = table.Columns.Add(identity, valueColumnType, columnAggregation, columnKeyValue)
                        End If

                    Case 23
                        reader.Validate(columnKind.ToString())
                        ' The sub-kind decides the layout: one referenced identity, a referenced
                        ' identity plus a column identity, or a classification plus a column
                        ' identity. Both keys are read before either is translated.
                        referenceKind = CType(reader.ReadInt32(), ReferencedByColumnType)
                        Select Case referenceKind
                            Case ReferencedByColumnType.TableIdentityAnyColumn
                                referencedIdentityKeyValue = reader.ReadInt32()
                                referencedIdentityKeyValue = modelCube.TranslateIdentityKey(referencedIdentityKeyValue)
                                referencedIdentity = modelCube.Identities(referencedIdentityKeyValue)
                                If isExportMode Then
                                    column = table.Columns.Add(identity, referencedIdentity)
                                    modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                                Else
                                    column = table.Columns.AddReferencedByColumn(identity, referencedIdentity, columnKeyValue)
                                End If

                            Case ReferencedByColumnType.TableIdentityColumnIdentity
                                referencedIdentityKeyValue = reader.ReadInt32()
                                referencedColumnIdentityKeyValue = reader.ReadInt32()
                                referencedIdentityKeyValue = modelCube.TranslateIdentityKey(referencedIdentityKeyValue)
                                referencedColumnIdentityKeyValue = modelCube.TranslateIdentityKey(referencedColumnIdentityKeyValue)
                                referencedIdentity = modelCube.Identities(referencedIdentityKeyValue)
                                referencedColumnIdentity = modelCube.Identities(referencedColumnIdentityKeyValue)
                                If isExportMode Then
                                    column = table.Columns.Add(identity, referencedIdentity, referencedColumnIdentity)
                                    modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                                Else
                                    column = table.Columns.AddReferencedByColumn(identity, referencedIdentity, referencedColumnIdentity, columnKeyValue)
                                End If

                            Case ReferencedByColumnType.TableClassificationColumnIdentity
                                classificationKeyValue = reader.ReadInt32()
                                referencedColumnIdentityKeyValue = reader.ReadInt32()
                                classificationKeyValue = modelCube.TranslateClassificationKey(classificationKeyValue)
                                referencedColumnIdentityKeyValue = modelCube.TranslateIdentityKey(referencedColumnIdentityKeyValue)
                                classification = modelCube.Classifications(classificationKeyValue)
                                referencedColumnIdentity = modelCube.Identities(referencedColumnIdentityKeyValue)
                                If isExportMode Then
                                    column = table.Columns.Add(identity, classification, referencedColumnIdentity)
                                    modelCube.MapColumnKey(columnKeyValue, column.KeyValue)
                                Else
                                    column = table.Columns.AddReferencedByColumn(identity, classification, referencedColumnIdentity, columnKeyValue)
                                End If
                        End Select

                    Case Else
                        reader.ThrowUnsupportedVersion("" & columnKind.ToString())
                End Select

                ' Each column record ends with its member identity keys and classification keys,
                ' both translated through the cube.
                If column IsNot Nothing Then
                    For j = 1 To reader.ReadInt32()
                        memberIdentityKeyValue = reader.ReadInt32()
                        memberIdentityKeyValue = modelCube.TranslateIdentityKey(memberIdentityKeyValue)
                        column.Identities.Add(memberIdentityKeyValue)
                    Next

                    For j = 1 To reader.ReadInt32()
                        columnClassificationKeyValue = reader.ReadInt32()
                        columnClassificationKeyValue = modelCube.TranslateClassificationKey(columnClassificationKeyValue)
                        column.Classifications.AddByKeyValue(columnClassificationKeyValue)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads the cells Table.WriteTableReferenceData writes; the two flags go on to the reference values
        ''' (validate them, drop the invalid ones).
        ''' </summary>
        Friend Sub LoadCells(reader As StreamSectionReader, isExportMode As Boolean, validateReferences As Boolean, dropInvalidReferences As Boolean, table As Table, tableKeyValue As Integer)
            Dim i As Integer
            Dim j As Integer
            Dim rowKeyValue As Integer
            Dim row As Row
            Dim value As String
            Dim status As CellStatus
            Dim columnKeyValue As Integer
            Dim modelCube As Cube
            Dim cellCount As Integer

            row = Nothing
            modelCube = m_myModel.Cube

            ' Layout: row count, then per row its key, cell count, and per cell the column key,
            ' value string and status. Rows come from LoadRows: the stored key in normal mode, or
            ' the MapRow mapping in export mode.
            For i = 1 To reader.ReadInt32()
                rowKeyValue = reader.ReadInt32()
                If isExportMode Then
                    ' A row with no export mapping still has its cells read and discarded, so the
                    ' reader stays aligned for the next row.
                    If Not modelCube.TryGetRow(tableKeyValue, rowKeyValue, row) Then
                        cellCount = reader.ReadInt32()
                        For j = 1 To cellCount
                            reader.ReadInt32()
                            reader.ReadString()
                            reader.ReadInt32()
                        Next
                        Continue For
                    End If
                Else
                    row = table.Rows(rowKeyValue)
                End If

                cellCount = reader.ReadInt32()
                For j = 1 To cellCount
                    columnKeyValue = reader.ReadInt32()
                    If isExportMode Then
                        ' Column keys are mapped through the cube so they match the keys
                        ' LoadColumns assigned.
                        columnKeyValue = modelCube.MapColumnKey(columnKeyValue)
                    End If
                    value = reader.ReadString()
                    status = CType(reader.ReadInt32(), CellStatus)
                    ' Only Available cells go through LoadValue with the reader and both reference
                    ' flags; other statuses are stored with their raw value through SetStatus.
                    If status = CellStatus.Available Then
                        row.Cells.LoadValue(reader, columnKeyValue, isExportMode, validateReferences, dropInvalidReferences, value)
                    Else
                        row.Cells.SetStatus(columnKeyValue, status, value)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Per row: key, 3D appearance flag and string, then for Version67, Version79 and Version80
        ''' a 3D node override plus 2D appearance and 2D node override. Next comes a 3D geometry
        ''' list, and for those same formats a 2D geometry list. Every field is read even when its
        ''' value is dropped, to keep the stream aligned.
        ''' </summary>
        Friend Sub LoadRows(reader As StreamSectionReader, saveMode As Cube.SaveFormat, isExportMode As Boolean, table As Table, tableKeyValue As Integer, excludedGeometryKeys As HashSet(Of Integer))
            Dim rowCount As Integer
            Dim i As Integer
            Dim j As Integer
            Dim rowKeyValue As Integer
            Dim row As Row
            Dim geometryKeyValue As Integer
            Dim modelCube As Cube = m_myModel.Cube

            rowCount = reader.ReadInt32()
            ' Only a FullAccessTable receives the row count in advance.
            If TypeOf table Is FullAccessTable Then
                CType(table, FullAccessTable).SetInitialRowCapacity(rowCount)
            End If

            For i = 1 To rowCount
                rowKeyValue = reader.ReadInt32()
                ' Export mode appends a row with a new key and records stored to new for
                ' LoadCells; otherwise AddUnsafe is given the stored key.
                If isExportMode Then
                    row = table.Rows.Add()
                    modelCube.MapRow(tableKeyValue, rowKeyValue, row)
                Else
                    row = table.Rows.AddUnsafe(rowKeyValue)
                End If

                If reader.ReadBoolean() Then
                    row.SetAppearance3DOverride(reader.ReadString())
                End If

                Select Case saveMode
                    Case Cube.SaveFormat.Version67, Cube.SaveFormat.Version79, Cube.SaveFormat.Version80
                        If reader.ReadBoolean() Then
                            row.Appearance3DNodeOverride.DeserializeFromCubeStream(reader, isExportMode, Me.Cube)
                        End If
                End Select

                Select Case saveMode
                    Case Cube.SaveFormat.Version67, Cube.SaveFormat.Version79, Cube.SaveFormat.Version80
                        If reader.ReadBoolean() Then
                            row.SetAppearance2DOverride(reader.ReadString())
                        End If
                        If reader.ReadBoolean() Then
                            row.Appearance2DNodeOverride.ReadContent(reader, isExportMode, Me.Cube)
                        End If
                End Select

                If reader.ReadBoolean() Then
                    For j = 1 To reader.ReadInt32()
                        geometryKeyValue = reader.ReadInt32()
                        If isExportMode Then
                            geometryKeyValue = modelCube.TranslateGeometry3DKey(geometryKeyValue)
                        End If
                        ' The exclusion set is checked after translation, so in export mode it has
                        ' to hold translated geometry keys. Excluded keys are still read from the
                        ' stream.
                        If Not excludedGeometryKeys.Contains(geometryKeyValue) Then
                            row.ReferenceGeometry3D.AddActorViaValue(geometryKeyValue)
                        End If
                    Next
                End If

                Select Case saveMode
                    Case Cube.SaveFormat.Version67, Cube.SaveFormat.Version79, Cube.SaveFormat.Version80
                        If reader.ReadBoolean() Then
                            For j = 1 To reader.ReadInt32()
                                geometryKeyValue = reader.ReadInt32()
                                If isExportMode Then
                                    geometryKeyValue = modelCube.TranslateGeometry2DKey(geometryKeyValue)
                                End If
                                ' 2D geometry keys are translated in export mode and added without
                                ' any exclusion check.
                                row.ReferenceGeometry2D.AddActor(New Actor2DKey(geometryKeyValue))
                            Next
                        End If
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Layout for streams without version fields: row key, 3D appearance, and 3D geometry only.
        ''' There is no exclusion set, so every geometry key read is added to the row.
        ''' </summary>
        Friend Sub LoadRows(reader As StreamSectionReader, isExportMode As Boolean, table As Table, tableKeyValue As Integer)
            Dim rowCount As Integer
            Dim i As Integer
            Dim j As Integer
            Dim rowKeyValue As Integer
            Dim row As Row
            Dim geometryKeyValue As Integer
            Dim modelCube As Cube

            modelCube = m_myModel.Cube
            rowCount = reader.ReadInt32()
            If TypeOf table Is FullAccessTable Then
                CType(table, FullAccessTable).SetInitialRowCapacity(rowCount)
            End If

            For i = 1 To rowCount
                rowKeyValue = reader.ReadInt32()
                If isExportMode Then
                    row = table.Rows.Add()
                    modelCube.MapRow(tableKeyValue, rowKeyValue, row)
                Else
                    row = table.Rows.AddUnsafe(rowKeyValue)
                End If

                If reader.ReadBoolean() Then
                    row.SetAppearance3DOverride(reader.ReadString())
                End If

                If reader.ReadBoolean() Then
                    For j = 1 To reader.ReadInt32()
                        geometryKeyValue = reader.ReadInt32()
                        If isExportMode Then
                            geometryKeyValue = modelCube.TranslateGeometry3DKey(geometryKeyValue)
                        End If
                        row.ReferenceGeometry3D.AddActorViaValue(geometryKeyValue)
                    Next
                End If
            Next
        End Sub



#End Region

    End Class

End Namespace
