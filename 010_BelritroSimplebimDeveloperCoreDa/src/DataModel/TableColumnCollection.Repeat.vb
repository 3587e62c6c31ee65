' Holds one table's columns in a dictionary keyed by each column's integer key value, and finds
' them by column key, identity key, identity string or name. Identity-based lookups first map the
' identity to the column key it is used in, through the parent table's identity collection, and
' then read the dictionary. The create methods look for an existing column with the same identity.
' If its definition matches they return it, and if it differs they throw. Otherwise they build the
' matching column subclass and register it through AddInternal, which notifies the model's tables,
' the table and the model. ConvertColumn swaps a column for one of another type under the same key
' value and moves the converted cell values into it.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' Enumerates as ColumnBase in dictionary value order. Its constructors are Friend, so only
    ''' code in this assembly can create one.
    ''' </summary>
    Public NotInheritable Class TableColumnCollection

        Implements IEnumerable(Of ColumnBase)

#Region "Declarations"

        ''' <summary>
        ''' Parent table. It is used to reach the table's identities, its model and the model's
        ''' tables for lookups and notifications, and is set to Nothing on disposal.
        ''' </summary>
        Private _table As Table
        ''' <summary>
        ''' Maps a column key value to its column. EnsureCapacity replaces it wholesale, and both
        ''' dispose paths set it to Nothing.
        ''' </summary>
        Private _columns As Dictionary(Of Integer, ColumnBase)
        ''' <summary>
        ''' When True, Purge, Remove, Clear, CreateColumn and CreateMeasureValueColumn throw
        ''' NotSupportedException. It is changed only through ActivateReadOnly and
        ''' DeactivateReadOnly.
        ''' </summary>
        Private _readOnly As Boolean

        ''' <summary>
        ''' Set by Dispose and DisposeInternal. CheckDisposedState turns it into an
        ''' ObjectDisposedException for the members that call it.
        ''' </summary>
        Private _disposed As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' A new collection starts empty and writable.
        ''' </summary>
        Friend Sub New(ByVal parent As Table)

            _table = parent
            _columns = New Dictionary(Of Integer, ColumnBase)()
            _readOnly = False
        End Sub

        ''' <summary>
        ''' Presizes the dictionary for initialCapacity entries. A negative value makes the
        ''' Dictionary constructor throw ArgumentOutOfRangeException.
        ''' </summary>
        Friend Sub New(ByVal parent As Table, ByVal initialCapacity As Integer)

            _table = parent
            _columns = New Dictionary(Of Integer, ColumnBase)(initialCapacity)
            _readOnly = False
        End Sub

#End Region

#Region "Public Members"

        Public ReadOnly Property IsReadOnly() As Boolean
            Get
                Return _readOnly
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh list on each call, so the result is a snapshot. Columns added or removed
        ''' later do not appear in it, and it cannot be used to change this collection.
        ''' </summary>
        Public ReadOnly Property AsReadOnly() As ReadOnlyCollection(Of ColumnBase)
            Get
                Dim rColumns As List(Of ColumnBase) = New List(Of ColumnBase)()
                For Each columnPair As KeyValuePair(Of Integer, ColumnBase) In _columns
                    rColumns.Add(columnPair.Value)
                Next
                Return rColumns.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _columns.Count
            End Get
        End Property

        ''' <summary>
        ''' Column identities are held by the parent table's identity collection, not by this
        ''' dictionary.
        ''' </summary>
        Public ReadOnly Property Identities As ReadonlyIdentityCollection
            Get
                CheckDisposedState()
                Return _table.Identities.ColumnIdentities
            End Get
        End Property

        Public ReadOnly Property Table As Table
            Get
                CheckDisposedState()
                Return _table
            End Get
        End Property

        ''' <summary>
        ''' Removes each column whose HasValues is False. It goes through the public Remove, so
        ''' every such column is disposed and removed from the model.
        ''' </summary>
        Public Sub Purge()
            CheckDisposedState()
            If _readOnly Then Throw New NotSupportedException("This operation is not supported on a read-only collection.")

            ' Keys are gathered first so the dictionary is not being enumerated while Remove runs,
            ' because Remove's work could change it.
            Dim unused As New List(Of ColumnKey)

            For Each pair As KeyValuePair(Of Integer, ColumnBase) In _columns
                If Not pair.Value.HasValues Then
                    unused.Add(New ColumnKey(pair.Key))
                End If
            Next

            For Each key As ColumnKey In unused
                Remove(key)
            Next

        End Sub

#End Region

#Region "Friend Members"

        ''' <summary>
        ''' Re-parents the collection without touching its columns. Later lookups and notifications
        ''' go to the new table.
        ''' </summary>
        Friend Sub SetTable(ByVal parentTable As Table)

            _table = parentTable
        End Sub

        ''' <summary>
        ''' Only affects members that test _readOnly. SetColumn, the ReferencedBy creators and
        ''' ConvertColumn do not test it.
        ''' </summary>
        Friend Sub ActivateReadOnly()

            _readOnly = True
        End Sub

        Friend Sub DeactivateReadOnly()

            _readOnly = False
        End Sub

        ''' <summary>
        ''' Replaces the dictionary with a presized one only when it is empty, and then returns
        ''' True. With any column present it returns False and leaves the entries untouched, so
        ''' resizing never drops a column.
        ''' </summary>
        Friend Function EnsureCapacity(ByVal capacity As Integer) As Boolean
            If _columns.Count > 0 Then Return False
            _columns = New Dictionary(Of Integer, ColumnBase)(capacity)
            Return True
        End Function

        ''' <summary>
        ''' Raw lookup by key value, with no disposed check.
        ''' </summary>
        Friend Function TryGetValue(ByVal columnKeyValue As Integer, ByRef column As ColumnBase) As Boolean

            Return _columns.TryGetValue(columnKeyValue, column)
        End Function

        ''' <summary>
        ''' Maps the identity to the column key it is used in. When that key is not valid, the
        ''' method returns False and leaves column as the caller passed it.
        ''' </summary>
        Friend Function TryGetValue(ByVal identityKey As IdentityKey, ByRef column As ColumnBase) As Boolean

            Dim usedKey As ColumnKey = _table.Identities.GetUsedInColumnKey(identityKey)
            If Not usedKey.IsValid Then Return False
            Return _columns.TryGetValue(usedKey.Value, column)
        End Function

        ''' <summary>
        ''' Stores newColumn under the existing column's key value, replacing the old entry or
        ''' adding one if that value was absent, and then notifies the model's table collection.
        ''' ConvertColumn relies on this to swap columns in place.
        ''' </summary>
        Friend Sub SetColumn(ByVal existingColumn As ColumnBase, ByVal newColumn As ColumnBase)

            _columns(existingColumn.GetKeyValue()) = newColumn
            _table.Model.Tables.OnColumnChanged(newColumn)
        End Sub

        ''' <summary>
        ''' Friend lookup by raw key value, with the disposed check.
        ''' </summary>
        Friend Function ContainsColumn(ByVal columnKeyValue As Integer) As Boolean

            CheckDisposedState()
            Return _columns.ContainsKey(columnKeyValue)
        End Function

#End Region

#Region "Public Members"

        ''' <summary>
        ''' Looks up key.Value directly, with no identity resolution.
        ''' </summary>
        Public Function Contains(ByVal key As ColumnKey) As Boolean

            CheckDisposedState()
            Return _columns.ContainsKey(key.Value)
        End Function

        ''' <summary>
        ''' A resolved column key whose Value is 0 counts as not found here, whereas TryGetValue
        ''' tests IsValid instead.
        ''' </summary>
        Public Function Contains(ByVal key As IdentityKey) As Boolean

            CheckDisposedState()
            Dim usedKey As ColumnKey = _table.Identities.GetUsedInColumnKey(key)
            If usedKey.Value = 0 Then Return False
            Return Contains(usedKey)
        End Function

        ''' <summary>
        ''' Resolves the string through the cube's identity collection. When that lookup yields
        ''' Nothing, the result is False.
        ''' </summary>
        Public Function Contains(ByVal key As String) As Boolean

            CheckDisposedState()
            Dim identity As IdentityBase = CType(_table.Model.Cube.Identities(key), IdentityBase)
            If identity Is Nothing Then Return False
            Return Contains(identity.Key)
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing for an unknown key value.
        ''' </summary>
        Friend ReadOnly Property ItemByColumnKeyValue(ByVal columnKeyValue As Integer) As ColumnBase

            Get
                CheckDisposedState()
                Dim result As ColumnBase = Nothing
                If _columns.TryGetValue(columnKeyValue, result) Then Return result
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' A missing key gives Nothing rather than KeyNotFoundException, so callers must test the
        ''' result.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As ColumnKey) As ColumnBase

            Get
                CheckDisposedState()
                Dim result As ColumnBase = Nothing
                If _columns.TryGetValue(key.Value, result) Then Return result
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' As in Contains(IdentityKey), a resolved key Value of 0 ends the lookup with Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As IdentityKey) As ColumnBase

            Get
                CheckDisposedState()
                Dim usedKey As ColumnKey = _table.Identities.GetUsedInColumnKey(key)
                If usedKey.Value = 0 Then Return Nothing
                Return Item(usedKey)
            End Get
        End Property

        ''' <summary>
        ''' String keys go through the cube's identities and then the identity-key overload. The
        ''' CType throws InvalidCastException if the cube returns something that is not an
        ''' IdentityBase.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As String) As ColumnBase

            Get
                CheckDisposedState()
                Dim identity As IdentityBase = CType(_table.Model.Cube.Identities(key), IdentityBase)
                If identity Is Nothing Then Return Nothing
                Return Item(identity.Key)
            End Get
        End Property

        ''' <summary>
        ''' Scans the table's column identities in order, comparing names with =. It returns the
        ''' first match that also has a column here; identities with the name but no column are
        ''' skipped. The cost grows linearly with the number of column identities.
        ''' </summary>
        Public ReadOnly Property ItemByName(ByVal name As String) As ColumnBase

            Get
                Dim result As ColumnBase = Nothing
                CheckDisposedState()
                For Each identity As IdentityBase In _table.Columns.Identities
                    If identity.Name = name Then
                        result = CType(Item(identity.Key), ColumnBase)
                        If result IsNot Nothing Then Return result
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Inserts first, then notifies in a fixed order: model tables, owning table, model.
        ''' Dictionary.Add throws ArgumentException if the key value is already taken, and then no
        ''' notification is sent. The column's Key must already be set by its constructor.
        ''' </summary>
        Private Sub AddInternal(ByVal column As ColumnBase)

            _columns.Add(column.Key.Value, column)
            _table.Model.Tables.OnColumnAdded(column)
            _table.ColumnAdded(column)
            _table.Model.OnColumnAdded(column)
        End Sub

        ''' <summary>
        ''' Creates a single-valued column. Every public Add overload passes -1 as existingKey.
        ''' </summary>
        Public Function Add(ByVal identity As IdentityBase, ByVal columnType As ColumnType) As ColumnBase
            Return CreateColumn(identity, columnType, AggregationType.Single, -1)
        End Function

        Public Function Add(ByVal identity As IdentityBase, ByVal columnType As ColumnType, ByVal aggregationType As AggregationType) As ColumnBase
            Return CreateColumn(identity, columnType, aggregationType, -1)
        End Function

        ''' <summary>
        ''' Disposed, read-only and null checks come first, and then an existing column with the
        ''' same identity is reused. Example: with a Double/Single column for identity X, Add(X,
        ''' Double) returns that column and logs a debug message, while Add(X, Double, List) or
        ''' Add(X, String) throws ArgumentException.
        ''' </summary>
        Friend Function CreateColumn(ByVal identity As IdentityBase, ByVal dataType As ColumnType, ByVal aggregation As AggregationType, ByVal existingKey As Integer) As ColumnBase

            Dim column As ColumnBase = Nothing

            CheckDisposedState()
            If _readOnly Then Throw New NotSupportedException("This operation is not supported on a read-only collection.")
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "Identity must not be null.")

            'INFO - Try to find existing column here
            column = Item(identity.Key)
            If column IsNot Nothing Then
                If column.ColumnType <> dataType Then Throw New ArgumentException("A column with this identity already exists with a different type.", "identity")
                If column.AggregationType <> aggregation Then Throw New ArgumentException("A column with this identity already exists with a different type.", "identity")
                Application.ReportDebug(String.Format("Column '{0}' already exists.", column.Name))
                Return column
            End If

            ' The aggregation picks the single or list family and the data type picks the class.
            ' ReferencedBy, MeasureValue and Calculated, and any unlisted type, return Nothing
            ' without adding anything. ReferencedBy and MeasureValue columns have their own
            ' creators below.
            Select Case aggregation

                Case AggregationType.Single

                    Select Case dataType

                        Case ColumnType.Boolean
                            column = New BooleanColumn(identity, Me, existingKey)

                        Case ColumnType.Double
                            column = New DoubleColumn(identity, Me, existingKey)

                        Case ColumnType.Integer
                            column = New IntegerColumn(identity, Me, existingKey)

                        Case ColumnType.Logical
                            column = New LogicalColumn(identity, Me, existingKey)

                        Case ColumnType.String
                            column = New StringColumn(identity, Me, existingKey)

                        Case ColumnType.Reference
                            column = New ReferenceColumn(identity, Me, existingKey)

                        Case ColumnType.ReferencedBy, ColumnType.MeasureValue, ColumnType.Calculated
                            'INFO - Do not allow adding ReferencedBy or MeasureValue columns via this method
                            Return Nothing

                        Case ColumnType.Mixed
                            column = New MixedColumn(identity, Me, existingKey)

                        Case ColumnType.Binary
                            column = New BinaryColumn(identity, Me, existingKey)

                        Case Else
                            Return Nothing

                    End Select

                ' Binary has no list class here, so Binary with List falls to Case Else and
                ' returns Nothing.
                Case AggregationType.List

                    Select Case dataType

                        Case ColumnType.String
                            column = New StringListColumn(identity, Me, existingKey)

                        Case ColumnType.ReferencedBy, ColumnType.MeasureValue, ColumnType.Calculated
                            Return Nothing

                        Case ColumnType.Boolean
                            column = New BooleanListColumn(identity, Me, existingKey)

                        Case ColumnType.Double
                            column = New DoubleListColumn(identity, Me, existingKey)

                        Case ColumnType.Integer
                            column = New IntegerListColumn(identity, Me, existingKey)

                        Case ColumnType.Logical
                            column = New LogicalListColumn(identity, Me, existingKey)

                        Case ColumnType.Mixed
                            column = New MixedListColumn(identity, Me, existingKey)

                        Case ColumnType.Reference
                            column = New ReferenceListColumn(identity, Me, existingKey)

                        Case Else
                            Return Nothing

                    End Select

            End Select

            AddInternal(column)

            Return column

        End Function

        ''' <summary>
        ''' Measure-value columns are chosen by unit type rather than by ColumnType.
        ''' </summary>
        Public Function Add(ByVal identity As IdentityBase, ByVal unitType As Core.Units.UnitType) As MeasureValueColumnBase
            Return CreateMeasureValueColumn(identity, unitType, AggregationType.Single, -1)
        End Function

        Public Function Add(ByVal identity As IdentityBase, ByVal unitType As Core.Units.UnitType, ByVal aggregationType As AggregationType) As MeasureValueColumnBase

            Return CreateMeasureValueColumn(identity, unitType, aggregationType, -1)
        End Function

        ''' <summary>
        ''' An existing column with this identity is reused only when it is a MeasureValue column
        ''' with the same aggregation and unit type; anything else throws. Example: an existing
        ''' single measure column requested again with List aggregation throws ArgumentException.
        ''' </summary>
        Friend Function CreateMeasureValueColumn(ByVal identity As IdentityBase, ByVal unitKind As Core.Units.UnitType, ByVal aggregation As AggregationType, ByVal existingKey As Integer) As MeasureValueColumnBase

            Dim existingColumn As ColumnBase = Nothing
            Dim column As MeasureValueColumnBase = Nothing

            CheckDisposedState()
            If _readOnly Then Throw New NotSupportedException("This operation is not supported on a read-only collection.")
            If identity Is Nothing Then Throw New ArgumentNullException("identity", "Identity must not be null.")

            'INFO - Try to find existing column here
            existingColumn = Item(identity.Key)

            If existingColumn IsNot Nothing Then

                ' OrElse short-circuits, so the cast to MeasureValueColumnBase runs only on
                ' columns already known to be MeasureValue columns with the same aggregation.
                If existingColumn.ColumnType <> ColumnType.MeasureValue OrElse existingColumn.AggregationType <> aggregation OrElse CType(existingColumn, MeasureValueColumnBase).UnitType <> unitKind Then
                    Throw New ArgumentException("A column with this identity already exists with a different type.", "identity")
                End If

                ' Unlike CreateColumn, a matching duplicate is logged as a warning rather than a
                ' debug message.
                Application.ReportWarning("MeasureValue column '" & existingColumn.Name & "' already exists.")
                Return CType(existingColumn, MeasureValueColumnBase)

            End If

            ' Only List and Single aggregation build a column here.
            If aggregation = AggregationType.List Then

                column = New MeasureValueListColumn(identity, unitKind, Me, existingKey)

            ElseIf aggregation = AggregationType.Single Then

                column = New MeasureValueColumn(identity, unitKind, Me, existingKey)

            End If

            AddInternal(column)

            Return column

        End Function

        Public Function Add(ByVal identity As IdentityBase, ByVal tableClassification As ClassificationBase, ByVal columnIdentity As IdentityBase) As ReferencedByColumn
            Return CreateReferencedByColumn(identity, tableClassification, columnIdentity, -1)
        End Function

        ''' <summary>
        ''' Checks the disposed state and the three arguments. An existing ReferencedBy column
        ''' matches when its table classification and column identity have the same key values as
        ''' the arguments; references are not compared.
        ''' </summary>
        Friend Function CreateReferencedByColumn(ByVal identity As IdentityBase, ByVal tableClassification As ClassificationBase, ByVal columnIdentity As IdentityBase, ByVal existingKey As Integer) As ReferencedByColumn

            Dim existingColumn As ColumnBase = Nothing
            Dim column As ReferencedByColumn = Nothing

            CheckDisposedState()

            If identity Is Nothing Then Throw New ArgumentNullException("identity", "Identity must not be null.")
            If tableClassification Is Nothing Then Throw New ArgumentNullException("tableClassification", "TableClassification must not be null.")
            If columnIdentity Is Nothing Then Throw New ArgumentNullException("columnIdentity", "ColumnIdentity must not be null.")

            'INFO - Try to find existing column here
            existingColumn = Item(identity.Key)

            If existingColumn Is Nothing Then

                column = New ReferencedByColumn(identity, tableClassification, columnIdentity, Me, existingKey)

                AddInternal(column)

                Return column

            Else

                ' Each cast comes after the ColumnType.ReferencedBy test and is joined to it by
                ' OrElse, so it runs only on ReferencedBy columns.
                If existingColumn.ColumnType <> ColumnType.ReferencedBy OrElse CType(existingColumn, ReferencedByColumn).ReferencedByTableClassification.GetKeyValue() <> tableClassification.GetKeyValue() OrElse CType(existingColumn, ReferencedByColumn).ReferencedByColumnIdentity.GetKeyValue() <> columnIdentity.GetKeyValue() Then
                    Throw New ArgumentException("A column with this identity already exists with a different definition.", "identity")
                End If

                Application.ReportWarning("ReferencedBy column '" & existingColumn.Name & "' already exists.")

                Return CType(existingColumn, ReferencedByColumn)

            End If

        End Function

        Public Function Add(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase, ByVal columnIdentity As IdentityBase) As ReferencedByColumn
            Return CreateReferencedByColumn(identity, tableIdentity, columnIdentity, -1)
        End Function

        ''' <summary>
        ''' Same flow as the classification overload, but the target table is given as an identity
        ''' and compared through ReferencedByTableIdentity.
        ''' </summary>
        Friend Function CreateReferencedByColumn(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase, ByVal columnIdentity As IdentityBase, ByVal existingKey As Integer) As ReferencedByColumn

            Dim existingColumn As ColumnBase = Nothing
            Dim column As ReferencedByColumn = Nothing

            CheckDisposedState()

            If identity Is Nothing Then Throw New ArgumentNullException("identity", "Identity must not be null.")
            If tableIdentity Is Nothing Then Throw New ArgumentNullException("tableIdentity", "TableIdentity must not be null.")
            If columnIdentity Is Nothing Then Throw New ArgumentNullException("columnIdentity", "ColumnIdentity must not be null.")

            'INFO - Try to find existing column here
            existingColumn = Item(identity.Key)

            If existingColumn Is Nothing Then

                column = New ReferencedByColumn(identity, tableIdentity, columnIdentity, Me, existingKey)

                AddInternal(column)

                Return column

            Else

                If existingColumn.ColumnType <> ColumnType.ReferencedBy OrElse CType(existingColumn, ReferencedByColumn).ReferencedByTableIdentity.GetKeyValue() <> tableIdentity.GetKeyValue() OrElse CType(existingColumn, ReferencedByColumn).ReferencedByColumnIdentity.GetKeyValue() <> columnIdentity.GetKeyValue() Then
                    Throw New ArgumentException("A column with this identity already exists with a different definition.", "identity")
                End If

                Application.ReportWarning("ReferencedBy column '" & existingColumn.Name & "' already exists.")

                Return CType(existingColumn, ReferencedByColumn)

            End If

        End Function

        Public Function Add(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase) As ReferencedByColumn
            Return CreateReferencedByColumn(identity, tableIdentity, -1)
        End Function

        ''' <summary>
        ''' Variant without a column identity. An existing column matches when it is a ReferencedBy
        ''' column whose table identity key value equals that of tableIdentity.
        ''' </summary>
        Friend Function CreateReferencedByColumn(ByVal identity As IdentityBase, ByVal tableIdentity As IdentityBase, ByVal existingKey As Integer) As ReferencedByColumn

            Dim existingColumn As ColumnBase = Nothing
            Dim column As ReferencedByColumn = Nothing

            CheckDisposedState()

            If identity Is Nothing Then Throw New ArgumentNullException("identity", "Identity must not be null.")
            If tableIdentity Is Nothing Then Throw New ArgumentNullException("tableIdentity", "TableIdentity must not be null.")

            'INFO - Try to find existing column here
            existingColumn = Item(identity.Key)

            If existingColumn Is Nothing Then

                column = New ReferencedByColumn(identity, tableIdentity, Me, existingKey)

                AddInternal(column)

                Return column

            Else

                If existingColumn.ColumnType <> ColumnType.ReferencedBy OrElse CType(existingColumn, ReferencedByColumn).ReferencedByTableIdentity.GetKeyValue() <> tableIdentity.GetKeyValue() Then
                    Throw New ArgumentException("A column with this identity already exists with a different definition.", "identity")
                End If

                Application.ReportWarning("ReferencedBy column '" & existingColumn.Name & "' already exists.")

                Return CType(existingColumn, ReferencedByColumn)

            End If

        End Function

        ''' <summary>
        ''' Returns False for an unknown key. For a known one it disposes the column first and then
        ''' asks the model to remove it by table key and column key. This method does not delete the
        ''' dictionary entry itself; RemovedInternal does that.
        ''' </summary>
        Public Function Remove(ByVal key As ColumnKey) As Boolean

            Dim column As ColumnBase = Nothing
            CheckDisposedState()
            If _readOnly Then Throw New NotSupportedException("This operation is not supported on a read-only collection.")
            If Not _columns.TryGetValue(key.Value, column) Then Return False
            column.Dispose()
            _table.Model.RemoveColumn(_table.Key, key)
            Return True
        End Function

        ''' <summary>
        ''' Removes the entry by the column's own key value. There is no disposed or read-only check
        ''' and no notification.
        ''' </summary>
        Friend Sub RemovedInternal(ByVal column As ColumnBase)

            _columns.Remove(column.Key.Value)
        End Sub

        ''' <summary>
        ''' Values are copied to a list before disposing, so the dictionary is not enumerated while
        ''' Dispose runs. Unlike Remove, this does not call the model's RemoveColumn; it empties the
        ''' dictionary afterwards.
        ''' </summary>
        Public Sub Clear()

            CheckDisposedState()
            If _readOnly Then Throw New NotSupportedException("This operation is not supported on a read-only collection.")

            Dim columns As List(Of ColumnBase) = New List(Of ColumnBase)()
            For Each columnPair As KeyValuePair(Of Integer, ColumnBase) In _columns
                columns.Add(columnPair.Value)
            Next
            For Each column As ColumnBase In columns
                column.Dispose()
            Next
            _columns.Clear()
        End Sub

#End Region

#Region "Convert column"

        ''' <summary>
        ''' The three PrepareConvertColumn overloads only build a PrepareConvertColumnResult: by
        ''' target type, by target unit, or by target and source units. Nothing changes until that
        ''' result is passed to ConvertColumn.
        ''' </summary>
        Public Function PrepareConvertColumn(ByVal item As ColumnBase, ByVal convertTo As ColumnType) As PrepareConvertColumnResult
            Return New PrepareConvertColumnResult(item, convertTo)
        End Function

        Public Function PrepareConvertColumn(ByVal item As ColumnBase, ByVal convertToUnit As Units.UnitDefinitionBase) As PrepareConvertColumnResult
            Return New PrepareConvertColumnResult(item, convertToUnit)
        End Function

        Public Function PrepareConvertColumn(ByVal item As ColumnBase, ByVal convertToUnit As Units.UnitDefinitionBase, ByVal convertFromUnit As Units.UnitDefinitionBase) As PrepareConvertColumnResult
            Return New PrepareConvertColumnResult(item, convertToUnit, convertFromUnit)
        End Function

        ''' <summary>
        ''' Builds the replacement under the old column's key value, so the key stays stable and
        ''' only the dictionary entry changes. It returns Nothing, having changed nothing, when the
        ''' prepared conversion is unsupported or the target type has no case below (for example
        ''' Reference, ReferencedBy, Mixed or Binary).
        ''' </summary>
        Public Function ConvertColumn(ByVal item As PrepareConvertColumnResult) As ColumnBase

            Dim newColumn As ColumnBase = Nothing
            Dim oldColumn As ColumnBase
            Dim eventsSuspended As Boolean
            Dim newIdentity As IdentityBase

            If Not item.IsSupportedConversion Then Return Nothing

            oldColumn = item.Column

            Select Case item.ConvertTo
                Case ColumnType.Boolean
                    ' Each new column is built on the old column's SourceIdentity.
                    newIdentity = CType(oldColumn.SourceIdentity, IdentityBase)
                    newColumn = New BooleanColumn(newIdentity, Me, oldColumn.Key.Value)

                Case ColumnType.Double
                    newIdentity = CType(oldColumn.SourceIdentity, IdentityBase)
                    newColumn = New DoubleColumn(newIdentity, Me, oldColumn.Key.Value)

                Case ColumnType.Integer
                    newIdentity = CType(oldColumn.SourceIdentity, IdentityBase)
                    newColumn = New IntegerColumn(newIdentity, Me, oldColumn.Key.Value)

                Case ColumnType.Logical
                    newIdentity = CType(oldColumn.SourceIdentity, IdentityBase)
                    newColumn = New LogicalColumn(newIdentity, Me, oldColumn.Key.Value)

                Case ColumnType.String
                    newIdentity = CType(oldColumn.SourceIdentity, IdentityBase)
                    newColumn = New StringColumn(newIdentity, Me, oldColumn.Key.Value)

                Case ColumnType.Reference, ColumnType.ReferencedBy
                    'Return NOT SUPPORTED
                    Return Nothing

                ' The unit type comes from the target unit. When that unit differs from the
                ' model's unit for its type, it is stored as an override on the new column.
                Case ColumnType.MeasureValue
                    newIdentity = CType(oldColumn.SourceIdentity, IdentityBase)
                    newColumn = New MeasureValueColumn(newIdentity, item.ConvertToUnit.UnitType, Me, oldColumn.Key.Value)
                    If Not (item.ConvertToUnit = _table.Model.GetUnit(item.ConvertToUnit.UnitType)) Then
                        CType(newColumn, MeasureValueColumnBase).SetUnitOverride(item.ConvertToUnit)
                    End If

            End Select

            If newColumn Is Nothing Then Return Nothing

            ' Identities and classifications are copied before the swap, so the new column carries
            ' them when SetColumn sends its change notification.
            newColumn.CopyIdentification(newColumn.Key, oldColumn.Identities, oldColumn.Classifications)

            ' The swap happens before cells are written, so this key value resolves to the new
            ' column in this collection while converted values are added.
            SetColumn(oldColumn, newColumn)

            ' Events are suspended here only if the model was not already suspended, and resumed
            ' below only in that case, so any outer suspension stays in place.
            If _table.Model.IsSuspendedEvents Then
                eventsSuspended = True
            Else
                _table.Model.SuspendEvents(False)
            End If

            ' ConvertedValues groups rows by converted value. Each row in a group receives that
            ' group's CellData under item.Column.Key, which has the same value as the new column's
            ' key.
            For Each columnConvertedValuePair As KeyValuePair(Of CellData, Query.RowCollection) In item.ConvertedValues
                For Each row As Row In columnConvertedValuePair.Value
                    row.Cells.Add(item.Column.Key, columnConvertedValuePair.Key)
                Next
            Next

            If Not eventsSuspended Then _table.Model.ResumeEvents()

            ' The old column is detached only after its values have moved, and then the model is
            ' given both the old and the new ColumnType.
            oldColumn.Detach()

            _table.Model.OnColumnConverted(newColumn, oldColumn.ColumnType, newColumn.ColumnType)

            Return newColumn

        End Function

#End Region

#Region "Dispose"

        ''' <summary>
        ''' Runs once; later calls return at once. Clear must run before _disposed is set because
        ''' Clear checks the disposed state itself. Clear also throws on a read-only collection, so
        ''' Dispose does too while read-only is active.
        ''' </summary>
        Friend Sub Dispose()

            If _disposed Then Return

            Clear()

            _columns = Nothing

            _table = Nothing

            _disposed = True
        End Sub

#End Region

#Region "IEnumerable Members"

        ''' <summary>
        ''' An empty collection returns an empty list enumerator. Otherwise the live dictionary
        ''' value enumerator is returned, and it throws InvalidOperationException if the dictionary
        ''' is modified during enumeration.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ColumnBase) Implements IEnumerable(Of ColumnBase).GetEnumerator
            If _columns.Count = 0 Then
                Dim emptyList As List(Of ColumnBase) = New List(Of ColumnBase)
                Return emptyList.GetEnumerator()
            End If
            Return _columns.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' Non-generic IEnumerable path; it shares the generic enumerator.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region


        ''' <summary>
        ''' Unlike Dispose, this does not test _disposed or the read-only flag and does not go
        ''' through Clear. It calls each column's DisposeInternal and then drops the references
        ''' without emptying the dictionary first.
        ''' </summary>
        Friend Sub DisposeInternal()

            For Each column As ColumnBase In Me
                column.DisposeInternal()
            Next

            _columns = Nothing

            _table = Nothing

            _disposed = True

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' The exception message names the runtime type's full name.
        ''' </summary>
        Private Sub CheckDisposedState()
            If Not _disposed Then Return
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

    End Class

End Namespace
