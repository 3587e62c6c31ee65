' Holds the in-scope column views of one table view in two places: an ordered list used for
' enumeration and Count, and a dictionary keyed by the integer column key used for lookups. Public
' lookups by name, identity or model column first resolve the column through the parent's model
' table, then look up its integer key in the dictionary. Add and Remove update the list, the
' dictionary and the parent's model view together, so the model view is told of each change.
' Dispose disposes every column view and releases both stores and the parent.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView
Public Class TableViewInscopeColumnCollection
    Implements IEnumerable(Of ColumnView)

#Region "private fields"

    ''' <summary>
    ''' Gives access to the model table for name and identity lookups and to the model view, which
    ''' is notified on add and remove.
    ''' </summary>
    Private _Parent As TableView
    ''' <summary>
    ''' Keeps insertion order, which is the order enumeration returns.
    ''' </summary>
    Private _Columns As List(Of ColumnView)

    ''' <summary>
    ''' [index: ColumnKey(int)]
    ''' </summary>
    Private _ColumnLookupByColumnKey As Dictionary(Of Integer, ColumnView)

    ''' <summary>
    ''' Set only as the last step of Dispose.
    ''' </summary>
    Private _isDisposed As Boolean

#End Region

#Region "internal constructor and controls"

    ''' <summary>
    ''' Capacity only presizes the list and the dictionary; more columns can still be added.
    ''' </summary>
    Friend Sub New(parent As TableView, capacity As Integer)
        _Parent = parent
        _Columns = New List(Of ColumnView)(capacity)
        _ColumnLookupByColumnKey = New Dictionary(Of Integer, ColumnView)(capacity)
    End Sub

    ''' <summary>
    ''' Adds a ColumnView to the collection.
    ''' </summary>
    Friend Sub Add(column As ColumnView)
        ' Add to list (self).
        _Columns.Add(column)
        ' Add to dictionary indexed columns.
        _ColumnLookupByColumnKey.Add(column.ColumnKey, column)
        ' Add to the column model.
        _Parent.ModelView.AddInscopeColumn(column)
    End Sub

    ''' <summary>
    ''' Only the dictionary changes; the list is left as it is. Assigning through the Dictionary
    ''' indexer adds the key if it is missing instead of throwing, so the list and the dictionary
    ''' stay aligned only when the key is already present.
    ''' </summary>
    Friend Sub UpdateDictIndex(columnKeyBefore As Integer, insertedAt As ColumnView)
        _ColumnLookupByColumnKey(columnKeyBefore) = insertedAt
    End Sub

    ''' <summary>
    ''' Removes a column by key.
    ''' </summary>
    Friend Function Remove(columnKey As Integer) As Boolean

        Dim existingColumn As ColumnView = Nothing
        ' An unknown key returns False and changes nothing, including the model view.
        If Not _ColumnLookupByColumnKey.TryGetValue(columnKey, existingColumn) Then
            Return False
        End If

        ' Called before the local removal. The result is passed on so the model view knows whether
        ' the underlying table column was removed as well.
        Dim tableColumnRemoved As Boolean = Me._Parent.RemoveTableColumnIfNoViews(existingColumn)

        ' Remove from collection.
        _Columns.Remove(existingColumn)

        ' Remove from dictionary index.
        _ColumnLookupByColumnKey.Remove(columnKey)

        ' Notify the model view.
        Me._Parent.ModelView.RemoveInscopeColumn(Me._Parent.TableKey, columnKey, tableColumnRemoved)

        ' Reached only after the list, the dictionary and the model view have all been updated.
        Return True
    End Function

#End Region

#Region "public accessors"

    ''' <summary>
    ''' Returns Nothing in two cases: the model table has no column with this name, or the column
    ''' exists but is not in this view's scope.
    ''' </summary>
    Public ReadOnly Property Item(key As String) As ColumnView
        Get
            If Me.IsDisposed Then
                Me.ThrowDisposeException()
            End If
            ' Return item.
            Dim tableColumn As ColumnBase = Me._Parent.ModelTable.Columns(key)
            If tableColumn Is Nothing Then
                Return Nothing
            Else
                Return Me.Item(tableColumn.ColumnKey)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Delegates to the IdentityKey overload, which does the disposed check.
    ''' </summary>
    Public ReadOnly Property Item(identity As Identification.IdentityBase) As ColumnView
        Get
            Return Me.Item(identity.Key)
        End Get
    End Property
    Public ReadOnly Property Item(key As Identification.IdentityKey) As ColumnView
        Get
            If Me.IsDisposed Then
                Me.ThrowDisposeException()
            End If
            ' Return item.
            Dim tableColumn As ColumnBase = Me._Parent.ModelTable.Columns(key)
            If tableColumn Is Nothing Then
                Return Nothing
            Else
                Return Me.Item(tableColumn.ColumnKey)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Skips the model-table lookup and uses the column's key directly, so a column from another
    ''' table with the same key value would match.
    ''' </summary>
    Public ReadOnly Property Item(modelColumn As ColumnBase) As ColumnView
        Get
            Return Me.Item(modelColumn.ColumnKey)
        End Get
    End Property
    Public ReadOnly Property Item(key As Identification.ColumnKey) As ColumnView
        Get
            Return Me.Item(key.Value)
        End Get
    End Property
    ''' <summary>
    ''' Every Item overload ends here. A missing key gives Nothing rather than an exception.
    ''' </summary>
    Friend ReadOnly Property Item(columnKeyValue As Integer) As ColumnView
        Get
            Dim v As ColumnView = Nothing

            If Not _ColumnLookupByColumnKey.TryGetValue(columnKeyValue, v) Then
                Return Nothing
            End If

            Return v
        End Get
    End Property

    ''' <summary>
    ''' False when the name is unknown to the model table as well as when the column is out of
    ''' scope.
    ''' </summary>
    Public ReadOnly Property Contains(key As String) As Boolean
        Get
            If Me.IsDisposed Then
                Me.ThrowDisposeException()
            End If
            Dim tableColumn As ColumnBase = Me._Parent.ModelTable.Columns(key)
            If tableColumn Is Nothing Then
                Return False
            Else
                Return Me.Contains(tableColumn.ColumnKey)
            End If
        End Get
    End Property
    Public ReadOnly Property Contains(identity As Identification.IdentityBase) As Boolean
        Get
            Return Me.Contains(identity.Key)
        End Get
    End Property
    Public ReadOnly Property Contains(key As Identification.IdentityKey) As Boolean
        Get
            If Me.IsDisposed Then
                Me.ThrowDisposeException()
            End If
            Dim tableColumn As ColumnBase = Me._Parent.ModelTable.Columns(key)
            If tableColumn Is Nothing Then
                Return False
            Else
                Return Me.Contains(tableColumn.ColumnKey)
            End If
        End Get
    End Property
    Public ReadOnly Property Contains(column As ColumnBase) As Boolean
        Get
            Return Me.Contains(column.ColumnKey)
        End Get
    End Property
    Public ReadOnly Property Contains(key As Identification.ColumnKey) As Boolean
        Get
            Return Me.Contains(key.Value)
        End Get
    End Property
    ''' <summary>
    ''' Every Contains overload ends in this dictionary key check.
    ''' </summary>
    Friend ReadOnly Property Contains(columnKeyValue As Integer) As Boolean
        Get
            Return _ColumnLookupByColumnKey.ContainsKey(columnKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Read from the list, not the dictionary.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return _Columns.Count
        End Get
    End Property

#End Region

#Region "Public getter methods"

    ''' <summary>
    ''' On the unknown-name path the ByRef column is left untouched. On the dictionary path
    ''' TryGetValue sets it to Nothing when the key is missing.
    ''' </summary>
    Public Function TryGetColumn(key As String, ByRef column As ColumnView) As Boolean
        If Me.IsDisposed Then
            Me.ThrowDisposeException()
        End If
        Dim tableColumn As ColumnBase = Me._Parent.ModelTable.Columns(key)
        If tableColumn Is Nothing Then
            Return False
        Else
            Return Me.TryGetColumn(tableColumn.ColumnKey, column)
        End If
    End Function
    Public Function TryGetColumn(identity As Identification.IdentityBase, ByRef column As ColumnView) As Boolean
        Return Me.TryGetColumn(identity.Key, column)
    End Function
    Public Function TryGetColumn(key As Identification.IdentityKey, ByRef column As ColumnView) As Boolean
        If Me.IsDisposed Then
            Me.ThrowDisposeException()
        End If
        Dim tableColumn As ColumnBase = Me._Parent.ModelTable.Columns(key)
        If tableColumn Is Nothing Then
            Return False
        Else
            Return Me.TryGetColumn(tableColumn.ColumnKey, column)
        End If
    End Function
    Public Function TryGetColumn(modelColumn As ColumnBase, ByRef column As ColumnView) As Boolean
        Return Me.TryGetColumn(modelColumn.ColumnKey, column)
    End Function
    Public Function TryGetColumn(key As Identification.ColumnKey, ByRef column As ColumnView) As Boolean
        Return Me.TryGetColumn(key.Value, column)
    End Function
    ''' <summary>
    ''' Base of all TryGetColumn overloads.
    ''' </summary>
    Friend Function TryGetColumn(columnKey As Integer, ByRef column As ColumnView) As Boolean
        Return _ColumnLookupByColumnKey.TryGetValue(columnKey, column)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of ColumnView) Implements IEnumerable(Of ColumnView).GetEnumerator
        ' Returns the List enumerator, which throws if Add or Remove changes the list during a For
        ' Each.
        Return _Columns.GetEnumerator()
    End Function
    ''' <summary>
    ''' The non-generic interface path reuses the generic enumerator.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

#Region "identity"

    Friend Sub Dispose()

        ' A second call returns at once, so the column views are disposed only once.
        If Me.IsDisposed Then
            Return
        End If

        ' Clear the dictionary.
        Me._ColumnLookupByColumnKey.Clear()

        ' Let dicitonary go.
        Me._ColumnLookupByColumnKey = Nothing

        ' Dispose columns.
        For Each column As ColumnView In Me._Columns
            ' Each view is disposed while the list is still intact. The list is cleared
            ' afterwards.
            column.Dispose()
        Next

        ' Clear the collection.
        Me._Columns.Clear()

        ' Let collection go.
        Me._Columns = Nothing

        ' Let parent go.
        Me._Parent = Nothing

        ' Set flag.
        Me._isDisposed = True
    End Sub
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._isDisposed
        End Get
    End Property
    Private Sub ThrowDisposeException()
        ' The exception names the runtime type of this collection.
        Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub

#End Region

End Class
End Namespace
