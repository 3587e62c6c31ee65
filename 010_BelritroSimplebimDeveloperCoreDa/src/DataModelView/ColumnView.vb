Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    ''' <summary>
    ''' This class represents a column in the data-model view.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class ColumnView
        Implements IComparable(Of ColumnView)
#Region "Construction"
        ''' <summary>
        ''' Constructs a new <seealso cref="ColumnView"/> object.
        ''' </summary>
        ''' <param name="table"></param>
        ''' <param name="modelColumn"></param>
        Public Sub New(table As TableView, modelColumn As ColumnBase)
            ' Only the key values are stored. The model column is looked up again on each access,
            ' and the keys stay readable after Dispose.
            tableField = table
            tableKeyValueField = table.KeyValue
            columnKeyValueField = modelColumn.KeyValue
        End Sub

        Private tableField As TableView
        Private m_defaultIdentity As IdentityBase

        Private ReadOnly columnKeyValueField As Integer
        Private ReadOnly tableKeyValueField As Integer

        ''' <summary>
        ''' Nothing until GetIndex or AttachIndex sets it, and again after RemoveIndex or Dispose.
        ''' </summary>
        Private columnIndexField As ColumnViewIndexBase
        ''' <summary>
        ''' Guards creation and removal of columnIndexField. It is set to Nothing in Dispose.
        ''' </summary>
        Private columnIndexSyncRoot As New Object

#End Region

#Region "Debugging"
        ''' <summary>
        ''' Gets a string, that can be used for the debugger display.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Most members throw ObjectDisposedException after Dispose. Catching it here keeps
                ' the debugger display usable for a disposed column.
                Try
                    Return String.Format("Column({0}.{1})", Table.Name, Me.Name)
                Catch ex As Exception
                    Return String.Format("ColumnView({0})", ex.Message)
                End Try
            End Get
        End Property

#End Region

#Region "Member access"
        ''' <summary>
        ''' Gets the column key.
        ''' </summary>
        Public ReadOnly Property Key As ColumnKey
            Get
                ' Do not check for disposed object so that IDs can still be retrieved.
                Return New ColumnKey(columnKeyValueField)
            End Get
        End Property

        ''' <summary>
        ''' Gets the column key value.
        ''' </summary>
        Public ReadOnly Property KeyValue As Integer
            Get
                ' Do not check for disposed object so that IDs can still be retrieved.
                Return columnKeyValueField
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="TableView"/> the column belongs to.
        ''' </summary>
        Public ReadOnly Property Table As TableView
            Get
                CheckAlive()
                Return tableField
            End Get
        End Property

        ''' <summary>
        ''' Gets the table key.
        ''' </summary>
        Public ReadOnly Property TableKey As TableKey
            Get
                ' Do not check for disposed object so that IDs can still be retrieved.
                Return New TableKey(tableKeyValueField)
            End Get
        End Property

        ''' <summary>
        ''' Gets the table key value.
        ''' </summary>
        Public ReadOnly Property TableKeyValue As Integer
            Get
                ' Do not check for disposed object so that IDs can still be retrieved.
                Return tableKeyValueField
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="ColumnBase"/> in the data-model domain that corresponds to the current <seealso cref="ColumnView"/> object.
        ''' </summary>
        ''' <remarks>
        ''' <para>Warning:</para>
        ''' <para>The <seealso cref="ColumnBase"/> returned by this property is only valid as long as the <seealso cref="ColumnView"/> object is alive. If the data-model view 
        ''' gets reloaded because of a change in the data model, the <seealso cref="ColumnView"/> object is disposed. Any references to this <seealso cref="ColumnBase"/> are invalid 
        ''' then.</para>
        ''' </remarks>
        Public ReadOnly Property ModelColumn As ColumnBase
            ' This property is accessed in other constructors. Thus, we can call CheckAlive at this place
            ' without further consideration of the order in which constructors are called.
            Get
                CheckAlive()
                ' Resolved by key through the table on every call. It throws after Dispose,
                ' because Table and this property both call CheckAlive.
                Return Table.ModelTable.Columns(columnKeyValueField)
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="ColumnBase.Name"/> of the ModelColumn.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                CheckAlive()
                ' Name follows the current default identity, so SetDefaultIdentity and
                ' ResetDefaultIdentity change Name and the debugger display.
                Return DefaultIdentity.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value, that indicates, whether the model column has any value.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                CheckAlive()
                Return Not ModelColumn.HasValues
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="ColumnType"/> of the ModelColumn.
        ''' </summary>
        Public ReadOnly Property ColumnType As ColumnType
            Get
                CheckAlive()
                Return ModelColumn.ColumnType
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="AggregationType"/> of the ModelColumn.
        ''' </summary>
        Public ReadOnly Property AggregationType As AggregationType
            Get
                CheckAlive()
                Return ModelColumn.AggregationType
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the column contains numeric values.
        ''' </summary>
        Public ReadOnly Property IsNumericColumn As Boolean
            Get
                ' No CheckAlive is needed here, since ModelColumn already throws once disposed.
                Return ModelColumn.IsNumericColumn
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating, whether the column is used as reference or as target reference of a relationship.
        ''' </summary>
        Public ReadOnly Property IsReferenceColumn As Boolean
            Get
                Return ModelColumn.IsReferenceColumn
            End Get
        End Property

        ''' <summary>
        ''' Gets a lazy collection that implements the <seealso cref="System.Collections.Generic.ICollection(Of T)"/> interface. The collection contains all
        ''' cells, that are in-scope. Thus, the collection contains all cells that are not filtered by a <seealso cref="RowView"/> filter.
        ''' </summary>
        ''' <returns>Returns a collection implementing the <seealso cref="System.Collections.Generic.ICollection(Of T)"/> interface.</returns>
        ''' <remarks>
        ''' <para>
        ''' Although the returned object implements the <seealso cref="System.Collections.Generic.ICollection(Of T)"/> generic interface, it is
        ''' not
        ''' a real collection object that has the same type as the only possibility to add items to a collection by </para>
        ''' <list type="bullet">
        ''' <item>adding or changing items in the underlying dataset via the original user interface,</item>
        ''' <item>calling a method on the <seealso cref="ColumnView"/> or model object to add an item.</item>
        ''' </list>
        ''' </remarks>
        Public Function InScopeCells() As ColumnViewInScopeCellCollection
            ' No CheckAlive here, and a new wrapper is returned on every call.
            Return New ColumnViewInScopeCellCollection(Me)
        End Function

        ''' <summary>
        ''' Gets a <seealso cref="ColumnIdentityCollection"/> that contains the identities. This collection contains multiple
        ''' <seealso cref="Identification.Identity"/> objects that represent different fields in the column. These can be used as identification 
        ''' key by the user.
        ''' </summary>
        Public ReadOnly Property Identities As ColumnIdentityCollection
            Get
                CheckAlive()
                Return ModelColumn.Identities
            End Get
        End Property

        ''' <summary>
        ''' Gets a <seealso cref="ColumnClassificationCollection"/> that contains the classifications. This collection contains multiple
        ''' <seealso cref="Identification.Classification"/> objects that represent different fields in a column. These can be used as identification 
        ''' key by the user.
        ''' </summary>
        Public ReadOnly Property Classifications As ColumnClassificationCollection
            Get
                CheckAlive()
                Return ModelColumn.Classifications
            End Get
        End Property

        ''' <summary>
        ''' False while the source identity is only a fallback. There is no CheckAlive, and after
        ''' Dispose this is False.
        ''' </summary>
        Friend ReadOnly Property IsDefaultIdentitySet As Boolean
            Get
                Return m_defaultIdentity IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the item that is used as default identity of the column.
        ''' </summary>
        ''' <value>Default identity (may be Nothing/null)</value>
        Public ReadOnly Property DefaultIdentity As IdentityBase
            Get
                Dim item As IdentityBase

                CheckAlive()

                ' An explicit choice wins; otherwise the model column's source identity is used.
                If m_defaultIdentity Is Nothing Then
                    item = ModelColumn.SourceIdentity
                Else
                    item = m_defaultIdentity
                End If

                Return item
            End Get
        End Property

        ''' <summary>
        ''' Tries to set the specified <paramref name="item"/> as default identity of the column.
        ''' </summary>
        ''' <returns>False, if the <paramref name="item"/> is not defined in this column.</returns>
        Public Function SetDefaultIdentity(item As IdentityBase) As Boolean
            Dim result As Boolean

            CheckAlive()

            ' Nothing is treated as a reset and returns True. An item missing from Identities
            ' returns False and leaves the current default unchanged.
            If item IsNot Nothing Then
                If ModelColumn.Identities.Contains(item) Then
                    m_defaultIdentity = item
                    result = True
                Else
                    result = False
                End If
            Else
                ResetDefaultIdentity()
                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Tries to set the item with specified <paramref name="key"/> as default identity of the column.
        ''' </summary>
        ''' <returns>False, if the <paramref name="key"/> is not defined in this column, or if it is nothing.</returns>
        Public Function SetDefaultIdentity(key As IdentityKey) As Boolean
            Dim result As Boolean

            Dim item As IdentityBase = Nothing

            CheckAlive()

            item = ModelColumn.Identities(key)

            ' A lookup that yields Nothing returns False; it never resets the default the way
            ' passing Nothing to the item overload does.
            If item IsNot Nothing Then
                result = SetDefaultIdentity(item)
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Tries to set the item with specified <paramref name="key"/> as default identity of the column.
        ''' </summary>
        ''' <returns>False, if the <paramref name="key"/> is not defined in this column, or if it is negative.</returns>
        Friend Function SetDefaultIdentity(key As Integer) As Boolean
            ' The integer is only wrapped; membership and the result rules are those of the
            ' IdentityKey overload.
            Return SetDefaultIdentity(New IdentityKey(key))
        End Function
        ''' <summary>
        ''' Skips CheckAlive and the Identities membership check, so the caller must pass an item of
        ''' this column or Nothing.
        ''' </summary>
        Friend Sub AssignDefaultIdentity(item As IdentityBase)
            m_defaultIdentity = item
        End Sub

        ''' <summary>
        ''' Resets the default identity of the column.
        ''' </summary>
        Public Sub ResetDefaultIdentity()
            CheckAlive()

            m_defaultIdentity = Nothing
        End Sub

        Friend Event CellValueChange(e As DataModel.CellValueChangeEventArgs)

        Friend Sub OnCellValueChange(ByVal e As DataModel.CellValueChangeEventArgs)
            ' With no index there is nothing to update and no listeners are told. When there is an
            ' index, it is updated before the event, so handlers see the new value.
            If columnIndexField IsNot Nothing Then
                columnIndexField.HandleRowCellValueChange(e)
                RaiseEvent CellValueChange(e)
            End If
        End Sub
#End Region

#Region "Index"
        ''' <summary>
        ''' Gets a boolean value, that indicates whether the column has an active index (True) or not (False).
        ''' </summary>
        Public ReadOnly Property HasIndex As Boolean
            Get
                CheckAlive()
                Return columnIndexField IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Without an index there is no in-scope state to invalidate.
        ''' </summary>
        Friend Sub SetInScopeDirty()
            If columnIndexField IsNot Nothing Then
                columnIndexField.SetInScopeDirty()
            End If
        End Sub

        ''' <summary>
        ''' Gets the <seealso cref="ColumnViewIndexBase"/> of the specified column.
        ''' </summary>
        ''' <param name="lazy">If lazy is true, then a lazy index is returned (without any sorting). If lazy is false, 
        ''' then a fully sorted index is returned. The collection values are sorted according to their natural order.</param>
        ''' <returns>Returns the column view index of the specified column. 
        ''' </returns>
        ''' <remarks>
        ''' <para>Side effect: If the index is not existing yet, then a new index object is created and the corresponding events are raised! 
        ''' Therefore, it is possible that giving illegal expressions in filters or queries break the data model, because events raised while an index is built 
        ''' might trigger events in the environment of low-level data model events, that are distrubed by the effect of a not fully instantiated low-level data model call.</para>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function GetIndex(lazy As Boolean) As ColumnViewIndexBase
            CheckAlive()

            ' Warning: object is locked!
            SyncLock columnIndexSyncRoot
                ' try to retrieve the previously created index
                If columnIndexField Is Nothing Then
                    ' Only the first call creates the index, and only that call honours
                    ' lazy:=False. An index that already exists, lazy or not, is returned as it
                    ' is.
                    Dim aggregation As AggregationType
                    aggregation = Me.AggregationType
                    ' create a new index
                    Select Case aggregation
                        Case Simplebim.Developer.Core.DataCube.AggregationType.Single
                            Select Case Me.ColumnType
                                Case ColumnType.Unknown
                                    Throw New InvalidOperationException("Column type is unknown in ColumnView.GetIndex().")
                                Case ColumnType.Reference
                                    Throw New InvalidOperationException("ColumnType.Reference not yet supported in ColumnView.GetIndex().")
                                Case ColumnType.ReferencedBy
                                    Throw New InvalidOperationException("ColumnType.ReferencedBy not yet supported in ColumnView.GetIndex().")
                                Case ColumnType.MeasureValue
                                    columnIndexField = New ColumnViewMeasureValueIndex(Me)
                                Case ColumnType.String
                                    columnIndexField = New ColumnViewStringIndex(Me)
                                Case ColumnType.Logical
                                    columnIndexField = New ColumnViewLogicalIndex(Me)
                                Case ColumnType.DateTime
                                    columnIndexField = New ColumnViewDateTimeIndex(Me)
                                Case ColumnType.Mixed
                                    Throw New InvalidOperationException("ColumnType.Mixed not supported in ColumnView.GetIndex().")
                                Case ColumnType.Binary
                                    Throw New InvalidOperationException("ColumnType.Binary not supported in ColumnView.GetIndex().")
                                Case ColumnType.Date
                                    columnIndexField = New ColumnViewDateIndex(Me)
                                Case ColumnType.TimeOfDay
                                    columnIndexField = New ColumnViewTimeOfDayIndex(Me)
                                Case ColumnType.Integer
                                    columnIndexField = New ColumnViewIntegerIndex(Me)
                                Case ColumnType.Double
                                    columnIndexField = New ColumnViewDoubleIndex(Me)
                                Case ColumnType.Boolean
                                    columnIndexField = New ColumnViewBooleanIndex(Me)
                            End Select
                        ' List aggregation always throws, with or without an existing index.
                        Case Simplebim.Developer.Core.DataCube.AggregationType.List
                            Throw New InvalidOperationException("Not defined yet in ColumnView.GetSubIndex().")
                    End Select

                    ' If the object index is not lazy, then build the object index completely now.
                    If Not lazy AndAlso columnIndexField IsNot Nothing Then columnIndexField.LoadIfNeeded()
                End If
            End SyncLock

            ' May be Nothing when the aggregation or column type matches no case that creates an
            ' index.
            Return columnIndexField
        End Function

        ''' <summary>
        ''' Removes the index of the specified column.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub RemoveIndex()
            CheckAlive()

            ' Warning: object is locked!
            SyncLock columnIndexSyncRoot
                ' remove the index
                If columnIndexField IsNot Nothing Then
                    ' The index is marked disposed before the reference is dropped, so code still
                    ' holding it can tell. The next GetIndex builds a fresh one.
                    columnIndexField.SetDisposed()
                    columnIndexField = Nothing
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Gets the <seealso cref="ColumnViewIndexBase"/> of the specified column, created as a sub index of the given gate indexes.
        ''' </summary>
        ''' <returns>Returns the column view index of the specified column. 
        ''' </returns>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function GetSubIndex(rows As RowViewCollection) As ColumnViewIndexBase
            Dim result As ColumnViewIndexBase = Nothing

            CheckAlive()

            ' Warning: object is locked!
            SyncLock columnIndexSyncRoot
                ' create a new index
                Dim aggregation As AggregationType
                aggregation = Me.AggregationType
                Select Case aggregation
                    Case Simplebim.Developer.Core.DataCube.AggregationType.Single
                        Select Case Me.ColumnType
                            Case ColumnType.Unknown
                                Throw New InvalidOperationException("Column type is unknown in ColumnView.GetIndex().")
                            Case ColumnType.Reference
                                Throw New InvalidOperationException("ColumnType.Reference not yet supported in ColumnView.GetIndex().")
                            Case ColumnType.ReferencedBy
                                Throw New InvalidOperationException("ColumnType.ReferencedBy not yet supported in ColumnView.GetIndex().")
                            Case ColumnType.MeasureValue
                                ' Each call builds a new sub-index from the fully built main index
                                ' and never stores it, so callers own the result. The DirectCast
                                ' relies on the main index being the type GetIndex creates for
                                ' this ColumnType; an index of another type set through
                                ' AttachIndex throws InvalidCastException here.
                                result = New ColumnViewMeasureValueIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewMeasureValueIndex), rows)
                            Case ColumnType.String
                                result = New ColumnViewStringIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewStringIndex), rows)
                            Case ColumnType.Logical
                                result = New ColumnViewLogicalIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewLogicalIndex), rows)
                            Case ColumnType.DateTime
                                result = New ColumnViewDateTimeIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewDateTimeIndex), rows)
                            Case ColumnType.Mixed
                                Throw New InvalidOperationException("ColumnType.Mixed not supported in ColumnView.GetIndex().")
                            Case ColumnType.Binary
                                Throw New InvalidOperationException("ColumnType.Binary not supported in ColumnView.GetIndex().")
                            Case ColumnType.Date
                                result = New ColumnViewDateIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewDateIndex), rows)
                            Case ColumnType.TimeOfDay
                                result = New ColumnViewTimeOfDayIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewTimeOfDayIndex), rows)
                            Case ColumnType.Integer
                                result = New ColumnViewIntegerIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewIntegerIndex), rows)
                            Case ColumnType.Double
                                result = New ColumnViewDoubleIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewDoubleIndex), rows)
                            Case ColumnType.Boolean
                                result = New ColumnViewBooleanIndex(DirectCast(Me.GetIndex(lazy:=False), ColumnViewBooleanIndex), rows)
                        End Select
                    Case Simplebim.Developer.Core.DataCube.AggregationType.List
                        Throw New InvalidOperationException("Not defined yet in ColumnView.GetSubIndex().")
                End Select
            End SyncLock

            Return result
        End Function

        ''' <summary>
        ''' Takes no lock and no CheckAlive. Nothing leaves the current index in place, and the
        ''' index is told which column owns it.
        ''' </summary>
        Friend Sub AttachIndex(index As ColumnViewIndexBase)
            If index IsNot Nothing Then
                columnIndexField = index
                columnIndexField.SetParentColumnView(Me)
            End If
        End Sub

        ''' <summary>
        ''' Gets the $Hash code of this instance.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            ' Only the column key is hashed, matching Equals, so hashing still works after
            ' Dispose.
            Return columnKeyValueField.GetHashCode()
        End Function

        ''' <summary>
        ''' Checks, whether the specified $Object is an equivalent instance of this class.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim result As Boolean

            ' Equality uses only the column key; the table key is not compared.
            If TypeOf obj Is ColumnView Then
                Dim i0 = Me.columnKeyValueField
                Dim o = DirectCast(obj, ColumnView)
                Dim i1 = o.columnKeyValueField

                result = i0.Equals(i1)
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' other must not be Nothing; ordering is by column key value.
        ''' </summary>
        Public Function CompareTo(other As ColumnView) As Integer Implements IComparable(Of ColumnView).CompareTo
            Return Me.columnKeyValueField.CompareTo(other.columnKeyValueField)
        End Function

        Public Shared Operator =(left As ColumnView, right As ColumnView) As Boolean
            ' Two Nothing operands are equal; Nothing and an instance are not.
            If left IsNot Nothing Then
                Return left.Equals(obj:=right)
            Else
                Return right Is Nothing
            End If
        End Operator
        Public Shared Operator <>(left As ColumnView, right As ColumnView) As Boolean
            Return Not (left = right)
        End Operator
#End Region

#Region "Disposing"
        Friend Sub Dispose()
            ' A second call does nothing. The key fields are kept so Key and TableKey stay
            ' readable.
            If Not IsDisposed Then
                ' Remove reference to the DataModel object
                tableField = Nothing

                m_defaultIdentity = Nothing

                columnIndexField = Nothing
                ' Once this is Nothing, a SyncLock on it would throw. GetIndex, GetSubIndex and
                ' RemoveIndex call CheckAlive first, so they never reach it.
                columnIndexSyncRoot = Nothing

                ' This sets the backing field of the read-only auto-property IsDisposed.
                _IsDisposed = True
            End If
        End Sub

        Public ReadOnly Property IsDisposed As Boolean

        Private Sub CheckAlive()
            ' Every member that touches the table, model column, identities or index goes through
            ' this check. Key, KeyValue, TableKey and TableKeyValue deliberately do not.
            If IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub
#End Region
    End Class
End Namespace
