Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units


Namespace DataModel

''' <summary>
''' Represents a collection of the column of a table and provides the methods to 
''' add, access and remove columns from the collection.
''' </summary>
Public NotInheritable Class TableColumnCollection
    Implements IEnumerable(Of ColumnBase)

    ''' <summary>
    ''' Initializes an instance of the Belritro.Simplebim.Developer.Core.DataCube.DataModel.TableColumnCollection
    ''' class. The instance created by this constructor will not be read-only.
    ''' </summary>
    ''' <param name="parent"></param>
    Friend Sub New(ByVal parent As Table)
        MyBase.New()
        'Intialize the collection
        _Parent = parent
        _Columns = New Dictionary(Of Integer, ColumnBase)

        'Not as read only collection
        _readOnly = False
    End Sub

    ''' <summary>
    ''' Initializes an instance of the Belritro.Simplebim.Developer.Core.DataCube.DataModel.TableColumnCollection
    ''' class with the specified initial capacity. The instance created by this constructor will not be read-only.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="initialCapacity">The number of elements in the collection for which space should be reserved.</param>
    Friend Sub New(ByVal parent As Table, ByVal initialCapacity As Integer)
        MyBase.New()
        'Intialize the collection
        _Parent = parent
        ' The table collection passes -1 when no capacity is given.
        _Columns = New Dictionary(Of Integer, ColumnBase)(System.Math.Max(0, initialCapacity))

        'Not as read only collection
        _readOnly = False
    End Sub

#Region "Members"

    ''' <summary>
    ''' Contains the columns of the collection
    ''' </summary>
    Private _Columns As Dictionary(Of Integer, ColumnBase)

    ''' <summary>
    ''' Contains a reference to the parent table
    ''' </summary>
    Private _Parent As Table

    ''' <summary>
    ''' Flag that indicates if the collection is read-only
    ''' </summary>
    Private _readOnly As Boolean

    ''' <summary>
    ''' Flag that indicates if the TableColumnCollection currently disposed.
    ''' </summary>
    Private _isDisposed As Boolean = False

#End Region

    ''' <summary>
    ''' Gets a value indicating whether the collection is read-only.
    ''' </summary>
    ''' <value>True if the collection is read-only, otherwise False.</value>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return Me._readOnly
        End Get
    End Property

    ''' <summary>
    ''' Returns a read-only wrapper for the current collection.
    ''' </summary>
    ''' <value>A read-only wrapper of the TableColumnCollection.</value>
    Public ReadOnly Property AsReadOnly As ReadOnlyCollection(Of ColumnBase)
        Get
            ' The list is a snapshot, so columns added or removed afterwards do not show up in the
            ' returned wrapper.
            Dim list As List(Of ColumnBase) = New List(Of ColumnBase)
            'Add columns to list
            For Each item As KeyValuePair(Of Integer, ColumnBase) In Me._Columns
                Call list.Add(item.Value)
            Next

            Return list.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of the columns currently in the collection.
    ''' </summary>
    ''' <value>The number of columns in the collection.</value>
    Public ReadOnly Property Count As Integer
        Get
            Return Me._Columns.Count
        End Get
    End Property

    ''' <summary>
    ''' Access the list of the column identities.
    ''' </summary>
    Public ReadOnly Property Identities() As ReadonlyIdentityCollection
        Get
            'Check that this instance is not disposed
            CheckIsDisposed()

            'Get the collection
            Return _Parent.Identities.ColumnIdentities
        End Get
    End Property

    ''' <summary>
    ''' Accesses the table that contains the TableColumnCollection.
    ''' </summary>
    ''' <value>The parent table of the TableColumnCollection.</value>
    Public ReadOnly Property Table As Table
        Get
            'Check that this instance is not disposed
            CheckIsDisposed()

            'Get the table data model
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Removes all columns where no data are attached.
    ''' </summary>
    ''' <exception cref="NotSupportedException">This collection is read-only.</exception>
    Public Sub Purge()
        'Check that the collection is not disposed
        Call CheckIsDisposed()

        'Make sure that removing items is allowed
        If _readOnly Then
            ' The read-only check comes before any column is inspected, so a read-only collection
            ' loses nothing.
            Throw New NotSupportedException("RemoveMethodNotSupportedOnReadOnlyCollection")
        Else
            'Remove all columns where column has no values
            Dim removeColumns As List(Of ColumnKey) = New List(Of ColumnKey)
            ' The keys are gathered into a separate list and removed in a second loop. This way no
            ' column is disposed and no model notification is raised while the dictionary is being
            ' enumerated.
            For Each x In _Columns
                If Not x.Value.HasValues Then
                    'Add key to remove cells
                    removeColumns.Add(New ColumnKey(x.Key))
                End If
            Next
            For Each k As ColumnKey In removeColumns
                'Remove the column
                Call Remove(k)
            Next
        End If
    End Sub

#Region "Methods For Internal Use"

    ''' <summary>
    ''' Sets the parent table of the column collection
    ''' </summary>
    ''' <param name="parentTable">The parent table of the column collection</param>
    Friend Sub SetParent(ByVal parentTable As Table)
        ' Every identity and name lookup and every notification goes through the parent set here.
        _Parent = parentTable
    End Sub

    ''' <summary>
    ''' Makes this column collection read only. Internal use only.
    ''' </summary>
    Friend Sub MakeReadOnly()
        ' While read-only, the typed and measure value Add methods, Remove, Clear and Purge throw
        ' NotSupportedException.
        _readOnly = True
    End Sub

    ''' <summary>
    ''' Makes this column collection writeable. Internal use only.
    ''' </summary>
    Friend Sub MakefWriteable()
        _readOnly = False
    End Sub

    ''' <summary>
    ''' Sets the capacity of the collection. Internal use only.
    ''' </summary>
    ''' <param name="capacity">The new capacity.</param>
    ''' <returns>True if the capacity is adjusted.</returns>
    Friend Function AdjustCapacity(ByVal capacity As Integer) As Boolean
        ' Only an empty collection gets a new dictionary with the requested capacity. With any
        ' column present, nothing changes and False is returned. A negative capacity makes the
        ' Dictionary constructor throw ArgumentOutOfRangeException.
        If _Columns.Count <= 0 Then
            _Columns = New Dictionary(Of Integer, ColumnBase)(capacity)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Try to get an item from the collection using the specified column key. Internal use only.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <param name="item">The current value.</param>
    ''' <returns>True if an item with the key exists.</returns>
    Friend Function TryGetItem(ByVal key As Integer, ByRef item As ColumnBase) As Boolean
        ' When the key is absent, item is set to Nothing and False is returned.
        Return _Columns.TryGetValue(key, item)
    End Function

    ''' <summary>
    ''' Try to get an item from the collection using any the specified identity key. Internal use only.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <param name="item">The current value.</param>
    ''' <returns>True if an item with the key exists.</returns>
    Friend Function TryGetItem(ByVal key As IdentityKey, ByRef item As ColumnBase) As Boolean
        'Try to get the column key
        Dim colKey As ColumnKey = _Parent.Identities.GetUsedInColumnKey(key)
        ' When the column key is not valid, False is returned and item is left as it was passed
        ' in.
        If colKey.IsValid Then
            Return _Columns.TryGetValue(colKey.Value, item)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces the current column with the provided new column. Internal use only.
    ''' </summary>
    ''' <param name="currentColumn">The current column.</param>
    ''' <param name="newColumn">The new column.</param>
    ''' <remarks>Assumes that the identity key (ColumnKey) is still the same.</remarks>
    Friend Sub ReplaceColumn(ByVal currentColumn As ColumnBase, ByVal newColumn As ColumnBase)
        ' The new column is stored under the key value of the current column, not under its own.
        ' Both columns must therefore share that key, or later lookups by the new column's key
        ' will not find it.
        _Columns(currentColumn.KeyValue) = newColumn
        ' Data is linked through RegisterForUseColumn instead of DoAdd, so the model's
        ' OnColumnAdded is not raised for a replacement.
        _Parent.Model.Tables.RegisterForUseColumn(newColumn)
    End Sub

    ''' <summary>
    ''' Try to get an item from the collection using the specified column key. Internal use only.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <returns>True if an item with the key exists.</returns>
    ''' <remarks>Does not check for a valid column key.</remarks>
    Friend Function ContainsWithoutChecks(ByVal key As Integer) As Boolean
        'Check that this instance is not disposed
        CheckIsDisposed()

        ' Any integer is accepted; the key value is not validated before the lookup.
        Return _Columns.ContainsKey(key)
    End Function

#End Region

#Region "Read Methods"

    ''' <summary>
    ''' Determines whether a column is in the collection.
    ''' </summary>
    ''' <param name="key">The column key.</param>
    ''' <returns>True if item is found in the collection; otherwise, false.</returns>
    Public Function Contains(ByVal key As ColumnKey) As Boolean
        'Check that this instance is not disposed
        CheckIsDisposed()

        'Try to get the column and see whether it is contained 
        Return _Columns.ContainsKey(key.Value)
    End Function

    ''' <summary>
    ''' Determines whether a column is in the collection.
    ''' </summary>
    ''' <param name="key">The identity key.</param>
    ''' <returns>True if item is found in the collection; otherwise, false.</returns>
    Public Function Contains(ByVal key As IdentityKey) As Boolean
        'Check that this instance is not disposed
        CheckIsDisposed()

        Dim colKey As ColumnKey = _Parent.Identities.GetUsedInColumnKey(key)
        ' The identity is turned into a column key through the table's identities. For a key value
        ' of 0 the dictionary is not queried and False is returned.
        If colKey.Value <> 0 Then
            Return Contains(colKey)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Determines whether a column is in the collection.
    ''' </summary>
    ''' <param name="key">The identity name.</param>
    ''' <returns>True if item is found in the collection; otherwise, false.</returns>
    Public Function Contains(ByVal key As String) As Boolean
        'Check that this instance is not disposed
        CheckIsDisposed()

        'Try to find the identity and get the key
        Dim ident As IdentityBase = _Parent.Model.Cube.Identities(key)
        If ident IsNot Nothing Then
            'Call contains
            Return Contains(ident.Key)
        Else
            'not contained into the model, can not be contained into the table
            Return False
        End If
    End Function

    ''' <summary>
    ''' Access the item based on the integer key.
    ''' </summary>
    ''' <param name="columnKeyValue"></param>
    ''' <returns></returns>
    Friend ReadOnly Property ItemByKeyValue(ByVal columnKeyValue As Integer) As ColumnBase
        Get
            Dim col As ColumnBase = Nothing

            'Check that this instance is not disposed
            CheckIsDisposed()

            If _Columns.TryGetValue(columnKeyValue, col) Then
                Return col
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Access the item based on the column's key value (ColumnBase.KeyValue), as the row cells and column views
    ''' look their columns up.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal keyValue As Integer) As ColumnBase
        Get
            Return Item(New ColumnKey(keyValue))
        End Get
    End Property

    ''' <summary>
    ''' Access the item based on the ColumnKey.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(ByVal key As ColumnKey) As ColumnBase
        Get
            Dim col As ColumnBase = Nothing

            'Check that this instance is not disposed
            CheckIsDisposed()

            ' A missing key returns Nothing instead of the KeyNotFoundException the dictionary
            ' indexer would throw.
            If _Columns.TryGetValue(key.Value, col) Then
                Return col
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Access the item based on the IdentityKey.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(ByVal key As IdentityKey) As ColumnBase
        Get
            'Check that this instance is not disposed
            CheckIsDisposed()

            Dim colKey As ColumnKey = _Parent.Identities.GetUsedInColumnKey(key)
            ' For a key value of 0 the dictionary is not queried and Nothing is returned.
            If colKey.Value <> 0 Then
                Return Item(colKey)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Access the item based on the name of the identity.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(ByVal key As String) As ColumnBase
        Get
            'Check that this instance is not disposed
            CheckIsDisposed()

            'Try to find the identity and get the key
            Dim ident As IdentityBase = _Parent.Model.Cube.Identities(key)
            If ident IsNot Nothing Then
                Return Item(ident.Key)
            Else
                'not contained into the model, can not be contained into the table
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Access the item based on the identity name.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property ItemByName(ByVal name As String) As ColumnBase
        Get
            'Check that this instance is not disposed
            CheckIsDisposed()

            'Find the identities that match the argument
            Dim col As ColumnBase = Nothing
            ' Several identities may share a name. The first one in enumeration order that has a
            ' column in this table is returned, and Nothing if none does.
            For Each iden As IdentityBase In _Parent.Columns.Identities
                If iden.Name = name Then
                    ' The lookup goes through the IdentityKey indexer, which returns Nothing when
                    ' the identity has no column here, so the loop goes on to the next identity
                    ' with that name.
                    col = Me(iden.Key)
                    If col IsNot Nothing Then Return col
                End If
            Next
            Return Nothing
        End Get
    End Property

#End Region

#Region "Write Methods"

    ''' <summary>
    ''' Adds a column to the collection (internal use). Adds the column to the dictionary and notifies the model.
    ''' </summary>
    ''' <param name="col">The column to add.</param>
    Private Sub DoAdd(ByVal col As ColumnBase)
        ' The dictionary entry is made first. Dictionary.Add throws ArgumentException for a key
        ' value already in use before any data linking or notification happens, and the handlers
        ' that follow see the column already in the collection.
        _Columns.Add(col.Key.Value, col)
        _Parent.Model.Tables.RegisterForUseColumn(col)
        _Parent.Model.OnColumnAdded(col)
    End Sub

    ''' <summary>
    ''' Adds a column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the columns content.</param>
    ''' <param name="columnType">The type of the column.</param>
    ''' <returns>The reference to the added column.</returns>
    ''' <exception cref="ArgumentException">The column exists with another column type or aggregation type.</exception>
    ''' <exception cref="ArgumentNullException">The identity is mandatory.</exception>
    ''' <exception cref="NotSupportedException">This collection is read-only.</exception>    
    ''' <remarks>If the column already exists as column or the combination of column type and aggregation
    ''' type does not match the aggregation type of an existing column, it will raise an --> exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal columnType As Columns.ColumnType) As ColumnBase
        ' -1 passes no preset column key value, the same as the other public Add overloads.
        Return Add(identity, columnType, AggregationType.Single, -1)
    End Function

    ''' <summary>
    ''' Adds a column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the columns content.</param>
    ''' <param name="columnType">The type of the column.</param>
    ''' <param name="aggregationType">The aggregation type of the column (list or single).</param>
    ''' <returns>The reference to the added column.</returns>
    ''' <exception cref="ArgumentException">The column exists with another column type or aggregation type.</exception>
    ''' <exception cref="ArgumentNullException">The identity is mandatory.</exception>
    ''' <exception cref="NotSupportedException">This collection is read-only.</exception>            
    ''' <remarks>If the column already exists as column or the combination of column type and aggregation
    ''' type does not match the aggregation type of an existing column, it will raise an --> exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal columnType As Columns.ColumnType, ByVal aggregationType As AggregationType) As ColumnBase
        'Pass to internal with an invalid column key value meaning that the calling system has not valid column value
        Return Add(identity, columnType, aggregationType, -1)
    End Function

#Region "Internal Use Only"

    ''' <summary>
    ''' Adds a column to the collection or returns the column if it exists in the collection already. Internal use only.
    ''' </summary>
    ''' <param name="identity">The identity of the columns content.</param>
    ''' <param name="colType">The type of the column.</param>
    ''' <param name="aggType">The aggregation type of the column (list or single).</param>
    ''' <param name="columnKeyValue">The value of the column that should be used. When provided the value must not be in use.</param>
    ''' <returns>The reference to the added or found column, or Nothing if the column type is not supported.</returns>
    Friend Function Add(ByVal identity As IdentityBase, ByVal colType As Columns.ColumnType, ByVal aggType As AggregationType, ByVal columnKeyValue As Integer) As ColumnBase
        ' Order of checks: the read-only flag, then a Nothing identity, then an existing column
        ' for the identity. An existing column is returned if its column type and aggregation type
        ' match and rejected with ArgumentException if not; only after that is a new column
        ' created and added.
        Dim colBase As ColumnBase = Nothing

        'Check that this instance is not disposed
        CheckIsDisposed()

        'Check that the method is allowed
        If _readOnly Then
            Throw New NotSupportedException("AddMethodNotSupportedOnReadOnlyCollection")
        ElseIf identity Is Nothing Then
            Throw New ArgumentNullException("identity", "IdentityMandatoryToCreateColumn")
        End If

        'Get the existing column
        colBase = Me(identity.Key)

        'Check that the existing column is using the same column type and aggregation type
        If colBase IsNot Nothing Then
            If colBase.ColumnType <> colType Then Throw New ArgumentException("identity", "ColumnCreateConflict")
            If colBase.AggregationType <> aggType Then Throw New ArgumentException("identity", "ColumnCreateConflict")
            ' Adding a column that already exists with matching types is not an error; it is only
            ' reported, and the existing column is returned.
            Application.ReportDebug(String.Format("Column {0} already exists in the table.", colBase.Name))
            'Return existing column
            Return colBase
        End If

        'Now try to add the column
        If aggType = AggregationType.List Then
            'Add column based on column type
            Select Case colType
                ' Date, DateTime and TimeOfDay have no column class of their own here. They are
                ' held in string columns, and SetColumnType/SetAggregateType record the requested type on the
                ' column.
                Case Columns.ColumnType.Date
                    colBase = New Columns.StringListColumn(identity, Me, columnKeyValue)
                    DirectCast(colBase, Columns.StringListColumn).SetAggregateType(colType)
                Case Columns.ColumnType.DateTime
                    colBase = New Columns.StringListColumn(identity, Me, columnKeyValue)
                    DirectCast(colBase, Columns.StringListColumn).SetAggregateType(colType)
                Case Columns.ColumnType.Double
                    colBase = New Columns.DoubleListColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Integer
                    colBase = New Columns.IntegerListColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Logical
                    colBase = New Columns.LogicalListColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Boolean
                    colBase = New Columns.BooleanListColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.String
                    colBase = New Columns.StringListColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.TimeOfDay
                    colBase = New Columns.StringListColumn(identity, Me, columnKeyValue)
                    DirectCast(colBase, Columns.StringListColumn).SetAggregateType(colType)
                Case Columns.ColumnType.Reference
                    colBase = New Columns.ReferenceListColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Mixed
                    colBase = New Columns.MixedListColumn(identity, Me, columnKeyValue)
                ' A type without a case returns Nothing without adding anything or raising a
                ' notification. For list columns this includes Binary; MeasureValue and
                ' ReferencedBy columns are added through their own methods.
                Case Else
                    'NOT SUPPORTED!
                    Return Nothing
            End Select
        ElseIf aggType = AggregationType.Single Then
            Select Case colType
                Case Columns.ColumnType.Date
                    colBase = New Columns.StringColumn(identity, Me, columnKeyValue)
                    DirectCast(colBase, Columns.StringColumn).SetColumnType(colType)
                Case Columns.ColumnType.DateTime
                    colBase = New Columns.StringColumn(identity, Me, columnKeyValue)
                    DirectCast(colBase, Columns.StringColumn).SetColumnType(colType)
                Case Columns.ColumnType.Double
                    colBase = New Columns.DoubleColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Integer
                    colBase = New Columns.IntegerColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Logical
                    colBase = New Columns.LogicalColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Boolean
                    colBase = New Columns.BooleanColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.String
                    colBase = New Columns.StringColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.TimeOfDay
                    colBase = New Columns.StringColumn(identity, Me, columnKeyValue)
                    DirectCast(colBase, Columns.StringColumn).SetColumnType(colType)
                Case Columns.ColumnType.Reference
                    colBase = New Columns.ReferenceColumn(identity, Me, columnKeyValue)
                ' Binary is accepted only as a single-value column.
                Case Columns.ColumnType.Binary
                    colBase = New Columns.BinaryColumn(identity, Me, columnKeyValue)
                Case Columns.ColumnType.Mixed
                    colBase = New Columns.MixedColumn(identity, Me, columnKeyValue)
                Case Else
                    'NOT SUPPORTED!
                    Return Nothing
            End Select
        End If

        'Add column to collection
        Call DoAdd(colBase)

        'Return reference
        Return colBase
    End Function

#End Region

    ''' <summary>
    ''' Adds a measure value column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the columns content.</param>
    ''' <param name="unitType">The unit type for the MeasureValueColumn.</param>
    ''' <returns>The reference to the added column.</returns>
    ''' <exception cref="ArgumentException">The column exists with another column type, aggregation type or unit type.</exception>
    ''' <exception cref="ArgumentNullException">The identity is mandatory.</exception>
    ''' <exception cref="NotSupportedException">This collection is read-only.</exception>   
    ''' <remarks>If the column already exists as column or the combination of column type and aggregation
    ''' type does not match the aggregation type of an existing column, it will raise an --> exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal unitType As Units.UnitType) As MeasureValueColumnBase
        ' A single-value measure value column with no preset column key value.
        Return AddMeasureValueColumn(identity, unitType, AggregationType.Single, -1)
    End Function

    ''' <summary>
    ''' Adds a measure value column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the columns content.</param>
    ''' <param name="unitType">The unit type for the MeasureValueColumn.</param>
    ''' <param name="aggregationType">The aggregation type of the column (list or single).</param>
    ''' <returns>The reference to the added column.</returns>
    ''' <exception cref="ArgumentException">The column exists with another column type, aggregation type or unit type.</exception>
    ''' <exception cref="ArgumentNullException">The identity is mandatory.</exception>
    ''' <exception cref="NotSupportedException">This collection is read-only.</exception>   
    ''' <remarks>If the column already exists as column or the combination of column type and aggregation
    ''' type does not match the aggregation type of an existing column, it will throw an exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal unitType As Units.UnitType, ByVal aggregationType As AggregationType) As MeasureValueColumnBase
        Return AddMeasureValueColumn(identity, unitType, aggregationType, -1)
    End Function

#Region "Internal Use Only"

    ''' <summary>
    ''' Adds a measure value column to the collection or returns the column if it exists in the collection already. Internal use only.
    ''' </summary>
    ''' <param name="identity">The identity of the columns content.</param>
    ''' <param name="measureUnitType">The unit type for the MeasureValueColumn.</param>
    ''' <param name="aggType">The aggregation type for the MeasureValueColumn.</param>
    ''' <param name="columnKeyValue">The value of the column that should be used. When provided the value must not be in use.</param>
    ''' <returns>The reference to the added colummn of the column if the column was found.</returns>
    Friend Function AddMeasureValueColumn(ByVal identity As IdentityBase,
                                         ByVal measureUnitType As Units.UnitType,
                                         ByVal aggType As AggregationType,
                                         ByVal columnKeyValue As Integer) As MeasureValueColumnBase
        'Get previously defined option within the collection
        Dim colBase As ColumnBase = Nothing
        Dim retVal As MeasureValueColumnBase = Nothing

        'Check that this instance is not disposed
        CheckIsDisposed()

        'Check that the method is allowed
        If _readOnly Then
            Throw New NotSupportedException("AddMethodNotSupportedOnReadOnlyCollection")
        ElseIf identity Is Nothing Then
            Throw New ArgumentNullException("identity", "IdentityMandatoryToCreateColumn")
        End If

        'Get or create the column
        colBase = Me(identity.Key)

        ' An existing column is returned only when it is a measure value column with the same
        ' aggregation type and unit type. Any difference throws ArgumentException and leaves the
        ' existing column as it is.
        If colBase IsNot Nothing Then
            'check that the column type, aggregation type and unit type did not change
            If colBase.ColumnType <> Columns.ColumnType.MeasureValue Then Throw New ArgumentException("identity", "ColumnCreateConflict")
            If colBase.AggregationType <> aggType Then Throw New ArgumentException("identity", "ColumnCreateConflict")
            ' The cast is reached only after the column type has been checked as MeasureValue
            ' above.
            If CType(colBase, MeasureValueColumnBase).UnitType <> measureUnitType Then Throw New ArgumentException("identity", "ColumnCreateConflict")
            Application.ReportWarning("Column " & colBase.Name & " already exists in the table.")
            'Return already defined column and exit
            Return CType(colBase, MeasureValueColumnBase)
        End If

        'Create the new column
        If aggType = AggregationType.List Then
            'Measure value list column
            retVal = New MeasureValueListColumn(identity, measureUnitType, Me, columnKeyValue)
        ElseIf aggType = AggregationType.Single Then
            'Add a simple column
            retVal = New MeasureValueColumn(identity, measureUnitType, Me, columnKeyValue)
        End If

        'Add the new column
        DoAdd(retVal)

        'Return column
        Return retVal
    End Function
#End Region

    ''' <summary>
    ''' Adds a referenced by column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the column.</param>
    ''' <param name="tableClassification">The classification of the table.</param>
    ''' <param name="columnIdentity">The identity of the column.</param>
    ''' <returns>The reference to the new column.</returns>
    ''' <exception cref="ArgumentNullException">The identity, the classification and the column identity are mandatory.</exception>      
    ''' <remarks>If the column already exists with another column type or other references, it will raise an exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal tableClassification As ClassificationBase, ByVal columnIdentity As IdentityBase) As ReferencedByColumn
        'Add a new column
        Return AddReferencedByColumn(identity, tableClassification, columnIdentity, -1)
    End Function

#Region "Internal Use Only"

    ''' <summary>
    ''' Adds a referenced by column to the collection. Internal use only.
    ''' </summary>
    ''' <param name="identity">The identity of the column.</param>
    ''' <param name="tableClassification">The classification of the table.</param>
    ''' <param name="columnIdentity">The identity of the column.</param>
    ''' <param name="columnKeyValue">The value of the column that should be used. When provided the value must not be in use.</param>
    ''' <returns>The reference to the new column.</returns>
    ''' <exception cref="ArgumentNullException">The identity, the classification and the column identity are mandatory.</exception>      
    ''' <remarks>If the column already exists with another column type or other references, it will raise an exception.</remarks>
    Friend Function AddReferencedByColumn(ByVal identity As IdentityBase, ByVal tableClassification As ClassificationBase, ByVal columnIdentity As IdentityBase, ByVal columnKeyValue As Integer) As ReferencedByColumn
        'Declaration
        Dim retVal As ReferencedByColumn = Nothing

        'Check that this instance is not disposed
        CheckIsDisposed()

        'Check that the method is allowed
        If identity Is Nothing Then
            Throw New ArgumentNullException("identity", "IdentityMandatoryToCreateColumn")
        ElseIf tableClassification Is Nothing Then
            Throw New ArgumentNullException("tableClassification", "TableClassificationParameterMandatoryWhenCreatingReferencedByCollection")
        ElseIf columnIdentity Is Nothing Then
            Throw New ArgumentNullException("columnIdentity", "ColumnIdentityMandatoryWhenCreatingReferencedByCollection")
        End If

        'Get identity 
        Dim colBase As ColumnBase = Me(identity.Key)

        'Check the existing column
        If colBase IsNot Nothing Then
            'Check the column type
            If colBase.ColumnType <> Columns.ColumnType.ReferencedBy Then
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If
            'Check the table classification
            If DirectCast(colBase, ReferencedByColumn).ReferencedByTableClassification.GetKey <> tableClassification.GetKey Then
                ' Table classifications are compared by their key values.
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If
            'Check the referenced column
            If DirectCast(colBase, ReferencedByColumn).ReferencedByColumnIdentity.KeyValue <> columnIdentity.KeyValue Then
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If

            Application.ReportWarning("Column " & colBase.Name & " already exists in the table.")

            'Return the current column
            Return DirectCast(colBase, ReferencedByColumn)
        End If

        'Create new columns that references to columns spread over multiple
        retVal = New ReferencedByColumn(identity, tableClassification, columnIdentity, Me, columnKeyValue)

        'Add the new column
        DoAdd(retVal)

        'Return column
        Return retVal
    End Function
#End Region

    ''' <summary>
    ''' Adds a referenced by column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the column.</param>
    ''' <param name="tableIdentity">The table identity.</param>
    ''' <param name="columnIdentity">The identity of the column.</param>
    ''' <returns>The reference to the new column.</returns>
    ''' <exception cref="ArgumentNullException">The identity, the table identity and the column identity are mandatory.</exception>         
    ''' <remarks>If the column already exists with another column type or other references, it will raise an exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase, ByVal columnIdentity As IdentityBase) As ReferencedByColumn
        'Add a new column
        Return AddReferencedByColumn(identity, tableIdentity, columnIdentity, -1)
    End Function

#Region "Internal Use Only"

    ''' <summary>
    ''' Adds a referenced by column to the collection. Internal use only.
    ''' </summary>
    ''' <param name="identity">The identity of the column.</param>
    ''' <param name="tableIdentity">The table identity.</param>
    ''' <param name="columnIdentity">The identity of the column.</param>
    ''' <param name="columnKeyValue">The value of the column that should be used. When provided the value must not be in use.</param>
    ''' <returns>The reference to the new column.</returns>
    ''' <exception cref="ArgumentNullException">The identity, the table identity and the column identity are mandatory.</exception>         
    ''' <remarks>If the column already exists with another column type or other references, it will raise an exception.</remarks>
    Friend Function AddReferencedByColumn(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase, ByVal columnIdentity As IdentityBase, ByVal columnKeyValue As Integer) As ReferencedByColumn
        'Declaration
        Dim retVal As ReferencedByColumn = Nothing

        'Check that this instance is not disposed
        CheckIsDisposed()

        'Check that the method is allowed
        If identity Is Nothing Then
            Throw New ArgumentNullException("identity", "IdentityMandatoryToCreateColumn")
        ElseIf tableIdentity Is Nothing Then
            Throw New ArgumentNullException("tableIdentity", "TableIdentityMandatoryWhenCreatingReferencedByCollection")
        ElseIf columnIdentity Is Nothing Then
            Throw New ArgumentNullException("columnIdentity", "ColumnIdentityMandatoryWhenCreatingReferencedByCollection")
        End If

        'Get identity 
        Dim colBase As ColumnBase = Me(identity.Key)

        'Check the existing column
        If colBase IsNot Nothing Then
            'Check the column type
            If colBase.ColumnType <> Columns.ColumnType.ReferencedBy Then
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If
            'Check the referenced table
            If DirectCast(colBase, ReferencedByColumn).ReferencedByTableIdentity.KeyValue <> tableIdentity.KeyValue Then
                ' An existing column is accepted only when both the referenced table and the
                ' referenced column match by key value.
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If
            'Check the referenced column
            If DirectCast(colBase, ReferencedByColumn).ReferencedByColumnIdentity.KeyValue <> columnIdentity.KeyValue Then
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If

            Application.ReportWarning("Column " & colBase.Name & " already exists in the table.")

            'Return the current column
            Return DirectCast(colBase, ReferencedByColumn)
        End If

        'Create new columns that references to columns spread over multiple
        retVal = New ReferencedByColumn(identity, tableIdentity, columnIdentity, Me, columnKeyValue)

        'Add the new column
        DoAdd(retVal)

        'Return column
        Return retVal
    End Function
#End Region

    ''' <summary>
    ''' Adds a referenced by column to the collection.
    ''' </summary>
    ''' <param name="identity">The identity of the column.</param>
    ''' <param name="tableIdentity">The table identity.</param>
    ''' <returns>The reference to the new column.</returns>
    ''' <exception cref="ArgumentNullException">The identity and the table identity are mandatory.</exception>         
    ''' <remarks>If the column already exists with another column type or another referenced table, it will raise an exception.</remarks>
    Public Function Add(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase) As ReferencedByColumn
        'Add a new column
        Return AddReferencedByColumn(identity, tableIdentity, -1)
    End Function

#Region "Internal Use Only"

    ''' <summary>
    ''' Adds a referenced by column to the collection. Internal use only.
    ''' </summary>
    ''' <param name="identity">The identity of the column.</param>
    ''' <param name="tableIdentity">The table identity.</param>
    ''' <param name="columnKeyValue">The value of the column that should be used. When provided the value must not be in use.</param>
    ''' <returns>The reference to the new column.</returns>
    ''' <exception cref="ArgumentNullException">The identity and the table identity are mandatory.</exception>         
    ''' <remarks>If the column already exists with another column type or another referenced table, it will raise an exception.</remarks>
    Friend Function AddReferencedByColumn(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase, ByVal columnKeyValue As Integer) As ReferencedByColumn
        'Declaration
        Dim retVal As ReferencedByColumn = Nothing

        'Check that this instance is not disposed
        CheckIsDisposed()

        'Check that the method is allowed
        If identity Is Nothing Then
            Throw New ArgumentNullException("identity", "IdentityMandatoryToCreateColumn")
        ElseIf tableIdentity Is Nothing Then
            Throw New ArgumentNullException("tableIdentity", "TableIdentityMandatoryWhenCreatingReferencedByCollection")
        End If

        'Get identity 
        Dim colBase As ColumnBase = Me(identity.Key)

        'Check the existing column
        If colBase IsNot Nothing Then
            'Check the column type
            If colBase.ColumnType = Columns.ColumnType.ReferencedBy Then
                'Check the referenced table
                If DirectCast(colBase, ReferencedByColumn).ReferencedByTableIdentity.KeyValue <> tableIdentity.KeyValue Then
                    ' Only the referenced table is compared in this overload. An existing
                    ' ReferencedBy column for the same table is returned whatever column it refers
                    ' to.
                    Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
                End If

                Application.ReportWarning("Column " & colBase.Name & " already exists in the table.")

                'Return the current column
                Return DirectCast(colBase, ReferencedByColumn)
            Else
                'Throw argument exception
                Throw New ArgumentException("identity", "ReferencedByColumnDoesNotMatchTargetColumnFromExistingColumn")
            End If
        End If

        'Create new columns that references to columns spread over multiple
        retVal = New ReferencedByColumn(identity, tableIdentity, Me, columnKeyValue)

        'Add the new column
        DoAdd(retVal)

        'Return column
        Return retVal
    End Function
#End Region

    ''' <summary>
    ''' Removes a column from the collection.
    ''' </summary>
    ''' <param name="key">The column key.</param>
    ''' <returns>True if the column is successfully found and removed, otherwise false. This method 
    ''' also returns false if key was not found in the original collection.</returns>
    Public Function Remove(ByVal key As ColumnKey) As Boolean
        'Check that this instance is not disposed
        CheckIsDisposed()

        Dim col As ColumnBase = Nothing
        'Check that the method is allowed
        If _readOnly Then
            Throw New NotSupportedException("RemoveMethodNotSupportedOnReadOnlyCollection")
        ElseIf _Columns.TryGetValue(key.Value, col) Then
            'Dispose the column and notify the model
            Call col.Dispose()
            ' The model is told after the column has been disposed. The notification carries the
            ' table key and the column key.
            _Parent.Model.OnColumnRemoved(_Parent.Key, key)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Removes a column from the collection. Internal use only.
    ''' </summary>
    ''' <param name="col">The column to remove.</param>
    Friend Sub DoRemove(ByVal col As ColumnBase)
        ' Dictionary.Remove returns False for a missing key value instead of throwing, so removing
        ' an absent column changes nothing.
        Call _Columns.Remove(col.Key.Value)
    End Sub

    ''' <summary>
    ''' Removes all columns from the collection.
    ''' </summary>
    ''' <exception cref="NotSupportedException">This collection is read-only.</exception>   
    Public Sub Clear()
        'Check that this instance is not disposed
        CheckIsDisposed()

        'Check that the method is allowed
        If _readOnly Then
            Throw New NotSupportedException("ClearMethodNotSupportedOnReadOnlyCollection")
        End If

        'Remove each item from the collection
        Dim l As List(Of ColumnBase) = New List(Of ColumnBase)
        ' The values are copied first, so the columns are disposed from a separate list rather
        ' than while _Columns is being enumerated. The dictionary is then cleared in one step.
        For Each c As KeyValuePair(Of Integer, ColumnBase) In _Columns
            l.Add(c.Value)
        Next
        'Dispose the columns
        For Each c As ColumnBase In l
            Call c.Dispose()
        Next

        'Now we can clear the collection
        Call _Columns.Clear()
    End Sub

#End Region

#Region "Convert Column"

    ''' <summary>
    ''' Begin to prepare a column conversion. 
    ''' </summary>
    ''' <param name="item">The item to convert.</param>
    ''' <param name="convertTo">The column type to which the column must be converted to.</param>
    ''' <returns>The PrepareConvertColumnResult instance that provides the information about the conversion.</returns>
    Public Function PrepareConvertColumn(ByVal item As ColumnBase,
                                         ByVal convertTo As Columns.ColumnType) As PrepareConvertColumnResult
        ' Nothing in the collection changes until ConvertColumn is called with the returned
        ' result.
        Return New PrepareConvertColumnResult(item, convertTo)
    End Function

    ''' <summary>
    ''' Begin to prepare a column conversion. 
    ''' </summary>
    ''' <param name="item">The item to convert.</param>
    ''' <param name="convertToUnit">The unit definition to which the column must be converted to.</param>
    ''' <returns>The PrepareConvertColumnResult instance that provides the information about the conversion.</returns>
    Public Function PrepareConvertColumn(ByVal item As ColumnBase,
                                         ByVal convertToUnit As UnitDefinitionBase) As PrepareConvertColumnResult
        'Call the PrepareConvertColumn with to unit
        'and item as input
        Return New PrepareConvertColumnResult(item, convertToUnit)
    End Function


    ''' <summary>
    ''' Begin to prepare a column conversion.
    ''' </summary>
    ''' <param name="item">The item to convert.</param>
    ''' <param name="convertToUnit">The unit definition to which the column must be converted to.</param>
    ''' <param name="convertFromUnit">The unit definition from which the column is converted from. If set to nothing, the original unit of the 
    ''' column is looked up automatically before conversion. When specified the column will
    ''' be converted assuming that it was 
    ''' defined based on the convertFromUnit (not the default column unit).</param>
    ''' <returns></returns>
    Public Function PrepareConvertColumn(ByVal item As ColumnBase,
                                         ByVal convertToUnit As UnitDefinitionBase,
                                         ByVal convertFromUnit As UnitDefinitionBase) As PrepareConvertColumnResult
        Return New PrepareConvertColumnResult(item, convertToUnit, convertFromUnit)
    End Function

    ''' <summary>
    ''' Converts the content of the column to another column type.
    ''' </summary>
    ''' <param name="item">The prepared conversion.</param>
    ''' <returns>The new column, or Nothing if the conversion is not supported.</returns>
    Public Function ConvertColumn(ByVal item As PrepareConvertColumnResult) As ColumnBase
        'The column that is converted
        Dim currentColumn As ColumnBase = Nothing
        Dim convertedColumn As ColumnBase = Nothing
        Dim eventsSuspended As Boolean = False

        'Check that the conversion is supported
        If Not item.IsSupportedConversion Then
            ' An unsupported conversion returns Nothing before any column is created.
            Return Nothing
        End If

        'Get the column that is converted
        currentColumn = item.Column

        Select Case item.ConvertTo
            ' For Reference and ReferencedBy, convertedColumn stays Nothing, so the method returns
            ' Nothing below and the current column stays in place unchanged. Any target type
            ' without a case here ends the same way.
            Case ColumnType.Reference, ColumnType.ReferencedBy
                'Not required, no error raised, no column is created
            Case ColumnType.String
                'Convert column 
                Dim idenCol As IdentityBase = currentColumn.SourceIdentity
                ' The converted column is built with the key value of the current column.
                ' ReplaceColumn therefore overwrites the same dictionary slot instead of adding a
                ' second entry, and the rows below can be written under item.Column.Key.
                convertedColumn = New Columns.StringColumn(idenCol, Me, currentColumn.Key.Value)
            Case ColumnType.Double
                Dim idenCol As IdentityBase = currentColumn.SourceIdentity
                convertedColumn = New Columns.DoubleColumn(idenCol, Me, currentColumn.Key.Value)
            Case ColumnType.Boolean
                Dim idenCol As IdentityBase = currentColumn.SourceIdentity
                convertedColumn = New Columns.BooleanColumn(idenCol, Me, currentColumn.Key.Value)
            Case ColumnType.Logical
                Dim idenCol As IdentityBase = currentColumn.SourceIdentity
                convertedColumn = New Columns.LogicalColumn(idenCol, Me, currentColumn.Key.Value)
            Case ColumnType.Integer
                Dim idenCol As IdentityBase = currentColumn.SourceIdentity
                convertedColumn = New Columns.IntegerColumn(idenCol, Me, currentColumn.Key.Value)
            Case ColumnType.MeasureValue
                ' This target needs item.ConvertToUnit to be set, as it is when the result comes
                ' from one of the unit overloads of PrepareConvertColumn.
                Dim idenCol As IdentityBase = currentColumn.SourceIdentity
                'Create a new measure value column
                convertedColumn = New Columns.MeasureValueColumn(idenCol,
                                                                 item.ConvertToUnit.UnitType,
                                                                 Me,
                                                                 currentColumn.Key.Value)
                'Override the unit when it is not the model unit of the unit type
                If Not (item.ConvertToUnit = _Parent.Model.Units.GetUnit(item.ConvertToUnit.UnitType)) Then
                    CType(convertedColumn, Columns.MeasureValueColumnBase).SetUnitOverride(item.ConvertToUnit)
                End If
        End Select

        'Not converted, return
        If convertedColumn Is Nothing Then
            ' This return happens before the replacement, so a skipped conversion leaves the
            ' collection and the rows untouched.
            Return Nothing
        End If

        'Take over the key, identities and classifications of the current column
        convertedColumn.SetKeyInformation(convertedColumn.Key, currentColumn.Identities, currentColumn.Classifications)

        'Call internal replace method
        ReplaceColumn(currentColumn, convertedColumn)

        'Suspend the events of the model while the values are converted
        If _Parent.Model.IsSuspendedEvents Then
            ' Events are suspended here only when the model is not already suspended, and the flag
            ' records that. The ResumeEvents call below therefore never ends a suspension that a
            ' caller started.
            eventsSuspended = True
        Else
            _Parent.Model.SuspendEvents(False)
        End If

        'Set the converted values to the rows
        For Each convertedValue As KeyValuePair(Of CellData, RowCollection) In item.ConvertedValues
            ' Each converted cell value is written to every row of its RowCollection. The key used
            ' is the old column key, which the converted column shares.
            If convertedValue.Value Is Nothing OrElse convertedValue.Value.Count = 0 Then Continue For
            For Each row As Row In convertedValue.Value
                If convertedValue.Key Is Nothing Then
                    row.Cells.Remove(item.Column.Key)
                Else
                    row.Cells.Add(item.Column.Key, convertedValue.Key)
                End If
            Next
        Next

        'Resume the events when they were suspended here
        If Not eventsSuspended Then
            ' Resumed only when the suspension was started by this method.
            _Parent.Model.ResumeEvents()
        End If

        'Release the old column and report the conversion
        currentColumn.DisposeExceptIdentity()
        ' The notification comes after the rows hold the new values and the old column has
        ' released its values. It carries both the old and the new column type.
        _Parent.Model.OnColumnConverted(convertedColumn, currentColumn.ColumnType, convertedColumn.ColumnType)

        'Report item has been converted
        Return convertedColumn
    End Function

#End Region

#Region "IEnumerable(Of ColumnBase) Implementation"

    Public Function GetEnumerator() As IEnumerator(Of ColumnBase) Implements IEnumerable(Of ColumnBase).GetEnumerator
        ' With no columns, an enumerator over a new empty list is returned. Otherwise it is the
        ' live enumerator of the dictionary values, which throws InvalidOperationException if
        ' columns are added or removed during the enumeration.
        If _Columns.Count = 0 Then
            Dim list As List(Of ColumnBase) = New List(Of ColumnBase)
            'No column exist
            Return (list.GetEnumerator())
        Else
            'Return values
            Return _Columns.Values.GetEnumerator()
        End If

    End Function

#End Region


#Region "IEnumerable Implementation"

    Public Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Non-generic enumeration uses the same enumerator as the generic one.
        Return Me.GetEnumerator()
    End Function

#End Region

#Region " IDisposable Support "

    ''' <summary>
    ''' Returns a value indicating whether this instance has been disposed.
    ''' </summary>
    ''' <value>True if this instance has been disposed, otherwise False.</value>
    ''' <remarks>When this instance is Disposed, only the property IsDisposed and
    ''' the method Dispose() can be called. All other property access and method
    ''' calls to a disposed TableColumnCollection instance will raise an ObjectDisposedException.</remarks>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Checks that this instance has not benn disposed.
    ''' </summary>
    ''' <exception cref="ObjectDisposedException">The TableColumnCollection instance is already been disposed.</exception>
    Private Sub CheckIsDisposed()
        ' Release also sets _isDisposed, so this check fails after either Dispose or Release.
        If IsDisposed Then Throw New ObjectDisposedException(Me.[GetType]().FullName)
    End Sub

    ''' <summary>
    ''' Disposes the current instance
    ''' </summary>
    Friend Sub Dispose()
        ' A second call returns at once, so Clear runs only once.
        If IsDisposed Then Return

        ' Clear has to run before the fields are set to Nothing and before _isDisposed becomes
        ' True, because it calls CheckIsDisposed and walks _Columns. Clear throws
        ' NotSupportedException on a read-only collection, so on such a collection Dispose throws
        ' before anything is released.
        Call Clear()
        _Columns = Nothing
        _Parent = Nothing
        ' Set last so that Clear above still passes CheckIsDisposed.
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' Releases the columns and disposes the current instance without clearing the collection.
    ''' </summary>
    Friend Sub Release()
        ' The columns are enumerated through this collection before _Columns is set to Nothing,
        ' and that order is required because GetEnumerator reads _Columns. Unlike Dispose, this
        ' path does not call Clear. So it runs on a read-only collection, the columns are released
        ' rather than disposed, and the model gets no removal notification.
        For Each col As ColumnBase In Me
            Call col.DisposeExceptIdentity()
        Next
        _Columns = Nothing
        _Parent = Nothing
        _isDisposed = True
    End Sub

#End Region

End Class
End Namespace
