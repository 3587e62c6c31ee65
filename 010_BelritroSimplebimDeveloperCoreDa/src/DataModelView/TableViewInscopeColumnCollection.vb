' Holds the column views of one table view that are in scope, kept twice: in a dictionary keyed by
' each view's integer KeyValue for lookup, and in a list that preserves the order of Add for
' enumeration and Count. Lookups by string, IdentityBase or IdentityKey first resolve the column
' through the parent's model table, then look up that column's KeyValue in the dictionary. Lookups
' by integer, ColumnKey or model column go straight to the dictionary. Add and Remove keep both
' stores in step and notify the parent's model view, and Dispose tears the collection down once.
Namespace DataModelView

    Public Class TableViewInscopeColumnCollection
        Implements IEnumerable(Of ColumnView)


        ''' <summary>
        ''' Owning table view. It supplies the model table used to resolve names, the model view
        ''' that receives add and remove notifications, and the filter state read during removal.
        ''' </summary>
        Private _parent As TableView
        ''' <summary>
        ''' Insertion-ordered store that backs enumeration and Count.
        ''' </summary>
        Private _list As List(Of ColumnView)
        ''' <summary>
        ''' Keyed by each ColumnView's KeyValue; all key-based lookups end here.
        ''' </summary>
        Private _dictionary As Dictionary(Of Integer, ColumnView)

#Region "Construction"

        ''' <summary>
        ''' Capacity presizes both stores so that filling them up to that many columns causes no
        ''' regrowth.
        ''' </summary>
        Friend Sub New(ByVal parent As TableView, ByVal capacity As Integer)
            MyBase.New()
            _parent = parent
            _list = New List(Of ColumnView)(capacity)
            _dictionary = New Dictionary(Of Integer, ColumnView)(capacity)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The dictionary is filled first because Dictionary.Add throws on a duplicate KeyValue. A
        ''' duplicate therefore leaves the list unchanged and raises no event.
        ''' </summary>
        Friend Sub Add(ByVal item As ColumnView)
            _dictionary.Add(item.KeyValue, item)
            _list.Add(item)
            _parent.ModelView.RaiseColumnViewAdded(item)
        End Sub
        ''' <summary>
        ''' Only the dictionary entry changes. Lookups by key return the new item, while enumeration
        ''' still yields the instance originally added to the list.
        ''' </summary>
        Friend Sub Update(ByVal keyValue As Integer, ByVal item As ColumnView)
            _dictionary(keyValue) = item
        End Sub
        ''' <summary>
        ''' Returns False for a key that is not held, and in that case raises no event.
        ''' </summary>
        Friend Function Remove(ByVal keyValue As Integer) As Boolean
            Dim wasRemoved As Boolean
            Dim column As ColumnView = Nothing
            If _dictionary.TryGetValue(keyValue, column) Then
                ' Whether the column was filtered in is read first; it tells the model view whether
                ' the removal changed the table's filtered-in columns.
                Dim removedFromTable As Boolean = _parent.IsColumnFilteredIn(column)
                _list.Remove(column)
                _dictionary.Remove(keyValue)

                ' The event carries the parent table's key, the removed column's key and the
                ' filtered-in flag read before removal.
                _parent.ModelView.RaiseColumnViewRemoved(_parent.KeyValue, keyValue, removedFromTable)
                wasRemoved = True
            Else
                wasRemoved = False
            End If

            Return wasRemoved
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' Resolves the string through the parent's model table columns, then looks up the resolved
        ''' column's KeyValue. Returns Nothing if the model has no such column or if its view is not
        ''' in this collection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As String) As ColumnView
            Get
                ' this is intentionally done via the dictionary to ensure the correct item
                CheckDisposed()
                Dim result As ColumnView = Nothing
                Dim column As DataModel.ColumnBase = _parent.ModelTable.Columns.Item(key)
                If (column IsNot Nothing) Then
                    result = Me(column.KeyValue)
                End If
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Forwards the identity's Key to the IdentityKey overload, so it resolves and checks
        ''' disposal the same way.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal identity As Identification.IdentityBase) As ColumnView
            Get
                Return Item(identity.Key)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As Identification.IdentityKey) As ColumnView
            Get
                ' this is intentionally done via the dictionary to ensure the correct item
                CheckDisposed()
                Dim result As ColumnView = Nothing
                Dim column As DataModel.ColumnBase = _parent.ModelTable.Columns.Item(key)
                If (column IsNot Nothing) Then
                    result = Me(column.KeyValue)
                End If
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Skips name resolution and uses the model column's KeyValue directly.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal modelColumn As DataModel.ColumnBase) As ColumnView
            Get
                Return Me(modelColumn.KeyValue)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As Identification.ColumnKey) As ColumnView
            Get
                Return Me(key.Value)
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing for a missing key instead of throwing, unlike the dictionary's own
        ''' indexer.
        ''' </summary>
        Friend Default ReadOnly Property Item(ByVal columnKeyValue As Integer) As ColumnView
            Get
                ' prefer dictionary for key access
                ' the dictionary access is faster especially for a large number of columns
                Dim retVal As ColumnView = Nothing
                Dim column As ColumnView = Nothing
                If (_dictionary.TryGetValue(columnKeyValue, column)) Then
                    retVal = column
                End If
                Return retVal
            End Get
        End Property

        ''' <summary>
        ''' False when the model table has no column with that name, and also when the column exists
        ''' but its view is not in scope here.
        ''' </summary>
        Public ReadOnly Property Contains(ByVal key As String) As Boolean
            Get
                ' this is intentionally done via the dictionary to ensure that the same key is used in the underlying call
                CheckDisposed()
                Dim result As Boolean
                Dim column As DataModel.ColumnBase = _parent.ModelTable.Columns.Item(key)
                If (column IsNot Nothing) Then
                    result = Contains(column.KeyValue)
                Else
                    result = False
                End If
                Return result
            End Get
        End Property
        Public ReadOnly Property Contains(ByVal identity As Identification.IdentityBase) As Boolean
            Get
                Return Contains(identity.Key)
            End Get
        End Property
        Public ReadOnly Property Contains(ByVal key As Identification.IdentityKey) As Boolean
            Get
                CheckDisposed()
                Dim result As Boolean
                Dim column As DataModel.ColumnBase = _parent.ModelTable.Columns.Item(key)
                If (column IsNot Nothing) Then
                    result = Contains(column.KeyValue)
                Else
                    result = False
                End If
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Uses the model column's KeyValue directly, without going through the parent's model
        ''' table.
        ''' </summary>
        Public ReadOnly Property Contains(ByVal column As DataModel.ColumnBase) As Boolean
            Get
                Return Contains(column.KeyValue)
            End Get
        End Property
        Public ReadOnly Property Contains(ByVal key As Identification.ColumnKey) As Boolean
            Get
                Return Contains(key.Value)
            End Get
        End Property
        Friend ReadOnly Property Contains(ByVal columnKeyValue As Integer) As Boolean
            Get
                Return _dictionary.ContainsKey(columnKeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Taken from the list, so it matches what enumeration yields.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>
        ''' When the name does not resolve in the model table, the result is False and the ByRef
        ''' column keeps whatever value the caller passed in. When the name resolves but the key is
        ''' not held, Dictionary.TryGetValue sets column to Nothing. For example, a name known to
        ''' the model but whose view was removed returns False with column = Nothing.
        ''' </summary>
        Public Function TryGetColumn(ByVal key As String, ByRef column As ColumnView) As Boolean
            ' this is intentionally done via the dictionary to ensure that the same key is used in the underlying call
            CheckDisposed()
            Dim result As Boolean
            Dim findColumn As DataModel.ColumnBase = _parent.ModelTable.Columns.Item(key)
            If (findColumn IsNot Nothing) Then
                result = TryGetColumn(findColumn.KeyValue, column)
            Else
                result = False
            End If

            Return result
        End Function
        Public Function TryGetColumn(ByVal identity As Identification.IdentityBase, ByRef column As ColumnView) As Boolean
            Return TryGetColumn(identity.Key, column)
        End Function
        ''' <summary>
        ''' Resolves the key through the model table the same way as the string overload. The ByRef
        ''' column is left untouched when resolution fails.
        ''' </summary>
        Public Function TryGetColumn(ByVal key As Identification.IdentityKey, ByRef column As ColumnView) As Boolean
            CheckDisposed()
            ' this is intentionally done via the dictionary to ensure the correct item
            Dim result As Boolean
            Dim findColumn As DataModel.ColumnBase = _parent.ModelTable.Columns.Item(key)
            If (findColumn IsNot Nothing) Then
                result = TryGetColumn(findColumn.KeyValue, column)
            Else
                result = False
            End If

            Return result
        End Function
        Public Function TryGetColumn(ByVal modelColumn As DataModel.ColumnBase, ByRef column As ColumnView) As Boolean
            Return TryGetColumn(modelColumn.KeyValue, column)
        End Function
        Public Function TryGetColumn(ByVal key As Identification.ColumnKey, ByRef column As ColumnView) As Boolean
            Return TryGetColumn(key.Value, column)
        End Function
        ''' <summary>
        ''' All TryGetColumn overloads end here, so they share the dictionary's semantics.
        ''' </summary>
        Friend Function TryGetColumn(ByVal keyValue As Integer, ByRef column As ColumnView) As Boolean
            Return _dictionary.TryGetValue(keyValue, column)
        End Function


        ''' <summary>
        ''' Yields views in the order they were added, taken from the list and not from the
        ''' dictionary.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ColumnView) Implements IEnumerable(Of ColumnView).GetEnumerator
            Return _list.GetEnumerator
        End Function

        ''' <summary>
        ''' The non-generic enumerator forwards to the generic one, so both walk the same list.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' The flag makes repeated calls harmless. Each contained view is disposed before the list
        ''' and the parent reference are released.
        ''' </summary>
        Friend Sub Dispose()
            If Not IsDisposed Then
                _dictionary.Clear()
                _dictionary = Nothing

                For Each item As ColumnView In _list
                    item.Dispose()
                Next
                _list.Clear()
                _list = Nothing

                _parent = Nothing

                _disposed = True
            End If
        End Sub

#End Region

#Region "Interface IDisposed"

        ''' <summary>
        ''' Set only by Dispose and never reset.
        ''' </summary>
        Private _disposed As Boolean

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Called by the lookups that go through _parent's model table, because _parent is Nothing
        ''' after Dispose.
        ''' </summary>
        Private Sub CheckDisposed()
            If (IsDisposed) Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
