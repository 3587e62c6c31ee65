Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' The column view represents a specific table in a given form, i.e. as list of rows or cell groups.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class ColumnView
        Implements IComparable(Of ColumnView)

#Region "Fields and Properties"

        ''' <summary>
        ''' The keys are kept as raw integers, so Key, TableKey and ColumnKeyValue still work after
        ''' Dispose clears the object references.
        ''' </summary>
        Private _table As TableView
        Private _defaultIdentity As IdentityBase
        Private _columnKey As Integer
        Private _tableKey As Integer
        Private _index As ColumnViewIndexBase
        ''' <summary>
        ''' Guards the creation and removal of _index.
        ''' </summary>
        Private _syncRoot As Object = New Object()
        Private _isDisposed As Boolean
#End Region

#Region "Construction Part"

        ''' <summary>
        ''' Creates a new instance of a column view object.
        ''' </summary>
        ''' <param name="table">The table view owning the column view.</param>
        ''' <param name="modelColumn">The related column from within the data model.</param>
        Public Sub New(table As TableView, modelColumn As ColumnBase)
            _table = table
            _tableKey = table.TableKeyValue
            ' Only the key is stored. ModelColumn looks the column up in the table's model on
            ' every access.
            _columnKey = modelColumn.ColumnKeyValue
        End Sub

#End Region

#Region "Public Interface"

        ''' <summary>
        ''' Gets the debugger display value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Try
                    ' Name throws once the view is disposed, and _table is then Nothing. Catching
                    ' the exception lets the debugger show its message instead of failing to
                    ' display the view.
                    Return String.Format(cColumnView_DebuggerDisplayFormat, _table.Name, Me.Name)
                Catch x As Exception
                    Return String.Format(cColumnView_DebuggerDisplayFormulaErrorFormat, x.Message)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the raw value of the column key.
        ''' </summary>
        Friend Property ColumnKeyValue As Integer
            Get
                Return _columnKey
            End Get
            Set(value As Integer)
                ' Changing the key also changes the results of Equals, GetHashCode and CompareTo,
                ' and makes ModelColumn resolve a different column.
                _columnKey = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the related table view of the current column view.
        ''' </summary>
        Public ReadOnly Property Table As TableView
            Get
                Me.ThrowIfDisposed()
                Return _table
            End Get
        End Property

        ''' <summary>
        ''' Returns the table key of the current column view.
        ''' </summary>
        Public ReadOnly Property TableKey As TableKey
            Get
                ' No disposed check, so this stays usable after Dispose.
                Return New TableKey(_tableKey)
            End Get
        End Property

        ''' <summary>
        ''' Gets the related model column of the current column view.
        ''' </summary>
        Public ReadOnly Property ModelColumn As ColumnBase
            Get
                Me.ThrowIfDisposed()
                ' Resolved on each call through the owning table's model table by column key.
                Return _table.ModelTable.Columns(_columnKey)
            End Get
        End Property

        ''' <summary>
        ''' Returns the column key of the current column view.
        ''' </summary>
        Public ReadOnly Property Key As ColumnKey
            Get
                Return New ColumnKey(_columnKey)
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of the column view in current context.
        ''' </summary>
        ''' <remarks>
        ''' Calls the <see cref="IdentityBase.Name" /> property of the default identity.
        ''' </remarks>
        Public ReadOnly Property Name As String
            Get
                Me.ThrowIfDisposed()
                ' Comes from the explicit default identity if one is set, otherwise from the
                ' column's source identity.
                Return Me.DefaultIdentity.Name
            End Get
        End Property

        ''' <summary>
        ''' Returns true, if column has any value. Returns false if not.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Not ModelColumn.HasValues
            End Get
        End Property

        ''' <summary>
        ''' Returns the column type of the specified column.
        ''' </summary>
        Public ReadOnly Property ColumnType As ColumnType
            Get
                Me.ThrowIfDisposed()
                Return Me.ModelColumn.ColumnType
            End Get
        End Property

        ''' <summary>
        ''' Returns the aggregation type of the specified column view.
        ''' </summary>
        Public ReadOnly Property AggregationType As AggregationType
            Get
                Me.ThrowIfDisposed()
                Return Me.ModelColumn.AggregationType
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the column holds numeric values.
        ''' </summary>
        Public ReadOnly Property IsNumericColumn() As Boolean
            Get
                ' There is no disposed check here, but ModelColumn throws ObjectDisposedException
                ' after Dispose.
                Return ModelColumn.IsNumericColumn
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the column is a reference column.
        ''' </summary>
        Public ReadOnly Property IsReferenceColumn() As Boolean
            Get
                Return ModelColumn.IsReferenceColumn
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new <see cref="ColumnViewInScopeCellCollection"/> instance containing all
        ''' cells in the column which are in scope.
        ''' </summary>
        ''' <returns>The initialized <see cref="ColumnViewInScopeCellCollection"/> instance.</returns>
        Public Function InScopeCells() As ColumnViewInScopeCellCollection
            ' A new collection is created on every call.
            Return New ColumnViewInScopeCellCollection(Me)
        End Function

        ''' <summary>
        ''' Returns a collection containing all identities supported by the specified column.
        ''' </summary>
        Public ReadOnly Property Identities As ColumnIdentityCollection
            Get
                Me.ThrowIfDisposed()
                Return Me.ModelColumn.Identities
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection containing all classifications supported by the specified column.
        ''' </summary>
        Public ReadOnly Property Classifications As ColumnClassificationCollection
            Get
                Me.ThrowIfDisposed()
                Return Me.ModelColumn.Classifications
            End Get
        End Property

#Region "Current Default Identity"

        ''' <summary>
        ''' Returns true if a default identity has been set explicitly.
        ''' </summary>
        Friend ReadOnly Property HasDefaultIdentity As Boolean
            Get
                ' True only for an explicitly set identity; the fallback to the source identity
                ' does not count.
                Return _defaultIdentity IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the default identity of the specified column.
        ''' </summary>
        Public ReadOnly Property DefaultIdentity As IdentityBase
            Get
                Me.ThrowIfDisposed()
                ' The explicit identity wins; Nothing falls back to the model column's source
                ' identity.
                Return If(_defaultIdentity, Me.ModelColumn.SourceIdentity)
            End Get
        End Property

        ''' <summary>
        ''' Sets the default identity for the current column in the parent table view.
        ''' </summary>
        ''' <param name="item">The identity to be used to identity members of the specified column and display them.</param>
        Public Function SetDefaultIdentity(item As IdentityBase) As Boolean
            Me.ThrowIfDisposed()

            ' Passing Nothing clears the explicit identity and counts as success.
            If item Is Nothing Then
                Me.ResetDefaultIdentity()
                Return True
            End If

            ' Only identities of this column are accepted. For any other identity the current
            ' default stays unchanged and the result is False.
            If Me.ModelColumn.Identities.Contains(item) = False Then
                Return False
            End If

            _defaultIdentity = item

            Return True
        End Function

        ''' <summary>
        ''' Sets the default identity for the current column in the parent table view.
        ''' The default identity is used to identity members of the specified column and display them.
        ''' To reset the default identity use the <see cref="ResetDefaultIdentity"/> method.
        ''' </summary>
        ''' <param name="key">The identity key to be used to identity members of the specified column and display them.</param>
        Public Function SetDefaultIdentity(key As IdentityKey) As Boolean
            Dim identity As IdentityBase = Nothing
            Dim success As Boolean

            Me.ThrowIfDisposed()
            ' If the lookup yields Nothing, success keeps its initial False and the default is not
            ' changed.
            identity = Me.ModelColumn.Identities(key)

            If identity IsNot Nothing Then
                success = Me.SetDefaultIdentity(identity)
            End If

            Return success
        End Function

        ''' <summary>
        ''' Sets the default identity for the current column in the parent table view.
        ''' Use of default identity depends on specific column type. Whereas the source identity 
        ''' is meant to uniquely identify cell values in a column, the default identity is used 
        ''' to display the cell values.
        ''' 
        ''' For entity identity columns (e.g. Square Feet), cell values are default 
        ''' identity values are the same (i.e. Square Feet). But for entity reference columns (e.g. 
        ''' IfcWall), default identity can differ from source identity (e.g. default is Name, source 
        ''' is GUID). 
        ''' </summary>
        ''' <param name="key">The identity key to be used to identity members of the specified column and display them.</param>
        Friend Function SetDefaultIdentityInternal(key As Integer) As Boolean
            ' Wraps the raw integer and applies the same membership check as the public overloads.
            Return Me.SetDefaultIdentity(New IdentityKey(key))
        End Function

        ''' <summary>
        ''' Performes nothing but set the _defaultIdentity field to the specified value.
        ''' </summary>
        Friend Sub SetDefaultIdentityFieldWithoutAppend(value As IdentityBase)
            ' Skips both the disposed check and the membership check. Any value, including
            ' Nothing, is stored as given.
            _defaultIdentity = value
        End Sub

        ''' <summary>
        ''' Resets the default identity of current column to its initial value.
        ''' </summary>
        Public Sub ResetDefaultIdentity()
            Me.ThrowIfDisposed()
            _defaultIdentity = Nothing
        End Sub

        Friend Delegate Sub CellValueChangedHandler(e As CellValueChangeEventArgs)

        Friend Event CellValueChanged As CellValueChangedHandler

        ''' <summary>
        ''' Passes a cell value change on to the index and raises the CellValueChanged event.
        ''' </summary>
        Friend Sub HandleCellValueChanged(e As CellValueChangeEventArgs)
            ' The index is updated before the event is raised, so handlers see the changed index.
            ' Without an index the event is not raised at all.
            If _index IsNot Nothing Then
                _index.HandleCellValueChanged(e)
                RaiseEvent CellValueChanged(e)
            End If
        End Sub

#End Region

#Region "Indexing"

        ''' <summary>
        ''' Returns true if the column view's index member has been assigned already, false if not. 
        ''' </summary>
        Public ReadOnly Property HasIndex As Boolean
            Get
                Me.ThrowIfDisposed()
                Return _index IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Informs the private _index member about dirty cell scope.
        ''' </summary>
        Friend Sub SetInScopeCellsDirty()
            If _index IsNot Nothing Then
                ' Does nothing when no index exists yet.
                _index.SetInScopeDirty()
            End If
        End Sub

        ''' <summary>
        ''' Builds the index once per view under the lock and caches it, so every later call returns
        ''' the same instance whatever lazy is. With lazy False the index is loaded before it
        ''' returns; with lazy True it may be returned unloaded.
        ''' </summary>
        Public Function GetIndex(lazy As Boolean) As ColumnViewIndexBase
            Me.ThrowIfDisposed()
            SyncLock _syncRoot
                If _index IsNot Nothing Then Return _index
                ' List aggregation, and column types without an index class, throw
                ' InvalidOperationException before anything is cached.
                Select Case Me.AggregationType
                    Case AggregationType.List
                        Throw New InvalidOperationException(cColumnView_InvalidAggregation)
                    Case AggregationType.Single
                        Select Case Me.ColumnType
                            Case ColumnType.Unknown
                                Throw New InvalidOperationException(cColumnView_InvalidColumnType)
                            Case ColumnType.Mixed
                                Throw New InvalidOperationException(cColumnView_InvalidColumnTypeMixed)
                            Case ColumnType.Binary
                                Throw New InvalidOperationException(cColumnView_InvalidColumnTypeBinary)
                            Case ColumnType.Boolean
                                _index = New ColumnViewBooleanIndex(Me)
                            Case ColumnType.Logical
                                _index = New ColumnViewLogicalIndex(Me)
                            Case ColumnType.Integer
                                _index = New ColumnViewIntegerIndex(Me)
                            Case ColumnType.Double
                                _index = New ColumnViewDoubleIndex(Me)
                            Case ColumnType.String
                                _index = New ColumnViewStringIndex(Me)
                            Case ColumnType.Reference
                                Throw New InvalidOperationException(cColumnView_InvalidColumnTypeReferences)
                            Case ColumnType.ReferencedBy
                                Throw New InvalidOperationException(cColumnView_InvalidColumnTypeBackReferences)
                            Case ColumnType.MeasureValue
                                _index = New ColumnViewMeasureValueIndex(Me)
                        End Select
                End Select

                If Not lazy Then
                    _index.Load()
                End If
                Return _index
            End SyncLock
        End Function

        Public Sub RemoveIndex()
            Me.ThrowIfDisposed()
            SyncLock _syncRoot
                If _index Is Nothing Then Return

                ' Marks the old index disposed before dropping it. The next GetIndex builds a
                ' fresh one.
                _index.SetDisposed()

                _index = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Builds a new index limited to the given rows from the full column index. The full index
        ''' is created and loaded first if needed. The result is not cached, so each call returns a
        ''' new instance.
        ''' </summary>
        Public Function GetSubIndex(rows As RowViewCollection) As ColumnViewIndexBase
            Dim result As ColumnViewIndexBase = Nothing
            Me.ThrowIfDisposed()
            ' GetIndex takes this same lock again on the same thread, which SyncLock allows
            ' because it is reentrant.
            SyncLock _syncRoot
                Select Case Me.AggregationType
                    Case AggregationType.List
                        Throw New InvalidOperationException("List indexing is under construction.")
                    Case AggregationType.Single
                        Select Case Me.ColumnType
                            Case ColumnType.Unknown
                                Throw New InvalidOperationException("Cannot index column of unknown type.")
                            Case ColumnType.Boolean
                                ' The cast relies on GetIndex having built the index class that
                                ' matches ColumnType. An index of another class assigned through
                                ' SetIndex makes DirectCast throw InvalidCastException.
                                result = New ColumnViewBooleanIndex(DirectCast(GetIndex(lazy:=False), ColumnViewBooleanIndex), rows)
                            Case ColumnType.Logical
                                result = New ColumnViewLogicalIndex(DirectCast(GetIndex(lazy:=False), ColumnViewLogicalIndex), rows)
                            Case ColumnType.Integer
                                result = New ColumnViewIntegerIndex(DirectCast(GetIndex(lazy:=False), ColumnViewIntegerIndex), rows)
                            Case ColumnType.Double
                                result = New ColumnViewDoubleIndex(DirectCast(GetIndex(lazy:=False), ColumnViewDoubleIndex), rows)
                            Case ColumnType.String
                                result = New ColumnViewStringIndex(DirectCast(GetIndex(lazy:=False), ColumnViewStringIndex), rows)
                            Case ColumnType.Reference
                                Throw New InvalidOperationException(cColumnView_InvalidColumnTypeReferences)
                            Case ColumnType.ReferencedBy
                                Throw New InvalidOperationException("Indexing not (yet) defined for back-references.")
                            Case ColumnType.MeasureValue
                                result = New ColumnViewMeasureValueIndex(DirectCast(GetIndex(lazy:=False), ColumnViewMeasureValueIndex), rows)
                            Case ColumnType.Mixed
                                Throw New InvalidOperationException("Indexing not defined for column type mixed")
                            Case ColumnType.Binary
                                Throw New InvalidOperationException("Binary columns cannot be indexed!")
                        End Select
                End Select
                Return result
            End SyncLock
        End Function

        Friend Sub SetIndex(value As ColumnViewIndexBase)
            ' Nothing is ignored, and the current index is kept.
            If value Is Nothing Then Return

            _index = value
            ' Binds the given index to this view.
            _index.SetColumnView(Me)
        End Sub

#End Region

#End Region

#Region "Class Override Part"

        ''' <summary>
        ''' Returns the hash code for the current column view.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            ' Uses only the column key, matching Equals.
            Return _columnKey.GetHashCode()
        End Function

        ''' <summary>
        ''' Compares the specified object with the column view.
        ''' </summary>
        ''' <param name="obj">The object to compare.</param>
        ''' <returns>True if object equals column view, false if not.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As ColumnView = TryCast(obj, ColumnView)
            If other Is Nothing Then
                Return False
            Else
                ' Only the column key is compared; the table key is not. Views of different tables
                ' with equal column keys are therefore equal.
                Return Me._columnKey.Equals(other._columnKey)
            End If
        End Function

        ''' <summary>
        ''' Compares the specified column view to the current column view and returns 0 for equality, -1 for smaller and +1 for bigger.
        ''' </summary>
        ''' <param name="other">The column view to compare with.</param>
        ''' <returns>0 for equality, -1 for smaller and +1 for bigger</returns>
        Public Function CompareTo(other As ColumnView) As Integer Implements IComparable(Of ColumnView).CompareTo
            ' Orders by column key ascending. For example, key 3 sorts before key 7.
            Return Me._columnKey.CompareTo(other._columnKey)
        End Function

        ''' <summary>
        ''' Checks if two column views are equal.
        ''' </summary>
        ''' <param name="left">The left column view object.</param>
        ''' <param name="right">The right column view object.</param>
        ''' <returns>True if column views are considered being equal.</returns>
        Public Shared Operator =(left As ColumnView, right As ColumnView) As Boolean
            ' Two Nothing values are equal; Nothing against an instance is not.
            If left Is Nothing Then
                Return right Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        ''' <summary>
        ''' Checks if two column views are not being equal.
        ''' </summary>
        ''' <param name="left">The left column view object.</param>
        ''' <param name="right">The right column view object.</param>
        ''' <returns>True if column views are considered being not equal.</returns>
        Public Shared Operator <>(left As ColumnView, right As ColumnView) As Boolean
            ' Defined as the negation of =, so both operators always agree.
            Return Not left = right
        End Operator

#End Region

#Region "IDisposable"

        ''' <summary>
        ''' Returns a value indicating that the instance has been disposed.
        ''' 
        ''' Cleanup all instance related data and sets the IsDisposed property to true on dispose.
        ''' 
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes the instance instead of waiting for the garbage collector to do it.
        ''' 
        ''' </summary>
        Friend Sub Dispose()
            ' Repeated calls do nothing.
            If Me.IsDisposed() Then Return

            _table = Nothing
            _defaultIdentity = Nothing
            _index = Nothing
            _syncRoot = Nothing
            ' From here on, members that call ThrowIfDisposed throw ObjectDisposedException.
            _isDisposed = True
        End Sub

#End Region

#Region "Helper Methods"

        Private Sub ThrowIfDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region
    End Class

End Namespace
