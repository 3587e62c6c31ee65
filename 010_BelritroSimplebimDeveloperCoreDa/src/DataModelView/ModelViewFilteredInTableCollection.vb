#Region "Imports statements"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region

Namespace DataModelView
''' <summary>
''' A live view over the in-scope tables of one ModelView. Nothing is cached except the in-scope
''' collection, so Count, First and enumeration reflect the filters as they stand when called.
''' </summary>
Public Class ModelViewFilteredInTableCollection
  Implements IEnumerable(Of TableView)

#Region "Private fields"
  Private _modelView As ModelView
  Private _inscopeTables As ModelViewInscopeTableCollection
  Private _disposed As Boolean
#End Region

#Region "Constructors"

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="parent">The parent object of this collection.</param>
  Friend Sub New(ByVal parent As ModelView)
    _modelView = parent
    ' The in-scope collection is read once here. Later lookups use this reference, not a fresh
    ' read from the view.
    _inscopeTables = _modelView.InScopeTables
  End Sub

#End Region

#Region "Public properties"

  ''' <summary>
  ''' The number of _inscope tables in the collection.
  ''' </summary>
  ''' <value></value>
  ''' <remarks>
  ''' The number depends on the current filters.
  ''' </remarks>
  Public ReadOnly Property Count As Integer
    Get
      ' Count walks the full filtered enumeration on every call. Its cost grows with the number of
      ' tables, and it can change between calls if the filters change.
      Dim _count As Integer
      For Each entry In Me
        _count += 1
      Next
      Return _count
    End Get
  End Property

  ''' <summary>
  ''' Returns the first table in the collection.
  ''' </summary>
  ''' <value></value>
  Public ReadOnly Property First As TableView
    Get
      Dim res As TableView
      res = Nothing
      ' Only the first element is taken. For an empty collection the loop body never runs, and
      ' Nothing is returned.
      For Each info In Me
        res = info
        Exit For
      Next
      Return res
    End Get
  End Property

  ''' <summary>
  ''' Retrieves an object by it's key.
  ''' </summary>
  ''' <param name="key">The key of the requested object.</param>
  ''' <value>Object being retrieved.</value>
  ''' <returns>The required object.</returns>
  ''' <remarks>
  ''' If 'key' is not a valid table name, the property returns Nothing.
  ''' </remarks>
  Public ReadOnly Property Item(ByVal key As String) As TableView
    Get
      Dim res As TableView
      Dim modelTable As Table
      Me.CheckDisposed()
      ' A name is resolved through the model's full table list first. A name that exists in the
      ' model but is filtered out of the view still gives Nothing, through the integer-key lookup.
      modelTable = _modelView.Model.Tables.Item(key)
      If Not modelTable Is Nothing Then
        res = Me.Item(modelTable.KeyValue)
      Else
        res = Nothing
      End If
      Return res
    End Get
  End Property

  ''' <summary>
  ''' Retrieves an object by it's identity.
  ''' </summary>
  ''' <param name="identity">The requested object's identity.</param>
  ''' <value>Object being retrieved.</value>
  ''' <returns>The required object.</returns>
  ''' <remarks>
  ''' If no table in the collection has the identity, the property returns Nothing.
  ''' </remarks>
  Public ReadOnly Property Item(ByVal identity As IdentityBase) As TableView
    Get
      ' The identity's key goes to the IdentityKey overload, which applies the same model lookup
      ' and filter checks.
      Return Me.Item(identity.Key)
    End Get
  End Property

  ''' <summary>
  ''' Retrieves an object by it's key.
  ''' </summary>
  ''' <param name="key">The key of the requested object.</param>
  ''' <value>Object being retrieved.</value>
  ''' <returns>The required object.</returns>
  ''' <remarks>
  ''' If no table in the collection has the key, the property returns Nothing.
  ''' </remarks>
  Public ReadOnly Property Item(ByVal key As IdentityKey) As TableView
    Get
      Dim res As TableView
      Dim modelTable As Table
      Me.CheckDisposed()
      ' The identity key is resolved against the whole model, and the in-scope and filter checks
      ' are then applied by the integer-key lookup.
      modelTable = _modelView.Model.Tables.Item(key)
      If Not modelTable Is Nothing Then
        res = Me.Item(modelTable.KeyValue)
      Else
        res = Nothing
      End If
      Return res
    End Get
  End Property

  ''' <summary>
  ''' Retrieves an object by the model table.
  ''' </summary>
  ''' <param name="modelTable">The corresponding model table.</param>
  ''' <value>Object being retrieved.</value>
  ''' <returns>The required object.</returns>
  ''' <remarks>
  ''' If the table is not in the collection, the property returns Nothing.
  ''' </remarks>
  Public ReadOnly Property Item(ByVal modelTable As Table) As TableView
    Get
      ' A model table is mapped by its integer key value, so a table from another model with the
      ' same key value would match.
      Return Me.Item(modelTable.KeyValue)
    End Get
  End Property

  ''' <summary>
  ''' Retrieves an object by it's key.
  ''' </summary>
  ''' <param name="key">The key of the requested object.</param>
  ''' <value>Object being retrieved.</value>
  ''' <returns>The required object.</returns>
  ''' <remarks>
  ''' If no table in the collection has the key, the property returns Nothing.
  ''' </remarks>
  Public ReadOnly Property Item(ByVal key As TableKey) As TableView
    Get
      ' The TableKey is reduced to its integer value, which is the key the in-scope collection is
      ' indexed by.
      Return Me.Item(key.Value)
    End Get
  End Property

  ''' <summary>
  ''' Retrieves an object by it's key.
  ''' </summary>
  ''' <param name="tableKeyValue">The key of the requested object.</param>
  ''' <value>Object being retrieved.</value>
  ''' <returns>The required object.</returns>
  ''' <remarks>
  ''' If no table in the collection has the key, the property returns Nothing.
  ''' </remarks>
  Friend ReadOnly Property Item(ByVal tableKeyValue As Integer) As TableView
    Get
      Dim res As TableView
      Dim tableItem As TableView
      tableItem = Nothing
      Me.CheckDisposed()
      ' Two checks are needed. A table present in the in-scope collection still counts as missing
      ' unless the view reports it in scope under the current filters.
      If _inscopeTables.TryGetTable(tableKeyValue, tableItem) Then
        If _modelView.TableFilteringAllows(tableItem) Then
          res = tableItem
        Else
          res = Nothing
        End If
      Else
        res = Nothing
      End If
      Return res
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection..
  ''' </summary>
  ''' <param name="key">The key of the required object.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  ''' <remarks>
  ''' If 'key' is not a valid table name, the property returns False.
  ''' </remarks>
  Public ReadOnly Property Contains(ByVal key As String) As Boolean
    Get
      Dim res As Boolean
      Dim modelTable As Table
      Me.CheckDisposed()
      modelTable = _modelView.Model.Tables.Item(key)
      If Not modelTable Is Nothing Then
        res = Me.Contains(modelTable.KeyValue)
      Else
        ' Assigning Nothing to a Boolean gives False, so an unknown name reports the table as
        ' absent.
        res = Nothing
      End If
      Return res
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection.
  ''' </summary>
  ''' <param name="identity">The requested object's identity.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  Public ReadOnly Property Contains(ByVal identity As IdentityBase) As Boolean
    Get
      Return Me.Contains(identity.Key)
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection.
  ''' </summary>
  ''' <param name="key">The key of the required object.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  Public ReadOnly Property Contains(ByVal key As IdentityKey) As Boolean
    Get
      Dim res As Boolean
      Dim modelTable As Table
      Me.CheckDisposed()
      modelTable = _modelView.Model.Tables.Item(key)
      If Not modelTable Is Nothing Then
        res = Me.Contains(modelTable.KeyValue)
      Else
        ' Nothing here is False, so an unknown identity key reports the table as absent.
        res = Nothing
      End If
      Return res
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection.
  ''' </summary>
  ''' <param name="table">The requested object's model table.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  Public ReadOnly Property Contains(ByVal table As Table) As Boolean
    Get
      Return Contains(table.KeyValue)
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection.
  ''' </summary>
  ''' <param name="table">The requested object's view table.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  Public ReadOnly Property Contains(ByVal table As TableView) As Boolean
    Get
      Return Me.Contains(table.KeyValue)
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection.
  ''' </summary>
  ''' <param name="key">The requested object's table key.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  Public ReadOnly Property Contains(ByVal key As TableKey) As Boolean
    Get
      Return Me.Contains(key.Value)
    End Get
  End Property

  ''' <summary>
  ''' Indicates the presence of the table view in the collection.
  ''' </summary>
  ''' <param name="tableKeyValue">The key of the required object.</param>
  ''' <value>Indicates the presence of the table view in the collection.</value>
  ''' <returns>True if exists; otherwise false.</returns>
  Friend ReadOnly Property Contains(ByVal tableKeyValue As Integer) As Boolean
    Get
      ' Contains shares the lookup in Item, so both always agree on which tables pass the filters.
      Return Me.Item(tableKeyValue) IsNot Nothing
    End Get
  End Property

#End Region

#Region "TryGetTable methods"

  ''' <summary>
  ''' Retrieves an object by it's name.
  ''' </summary>
  ''' <param name="key">The key of the required object.</param>
  ''' <param name="table">The resulting view table.</param>
  ''' <returns>True if the table view with defined key was found.</returns>
  ''' <remarks>
  ''' If 'key' is not a valid table name, the method returns False.
  ''' </remarks>
  Public Function TryGetTable(ByVal key As String, ByRef table As TableView) As Boolean
    Dim res As Boolean
    Dim modelTable As Table
    Me.CheckDisposed()
    modelTable = _modelView.Model.Tables.Item(key)
    If Not modelTable Is Nothing Then
      res = Me.TryGetTable(modelTable.KeyValue, table)
    Else
      ' Nothing here is False, so an unknown name returns False, and the table argument is not
      ' touched.
      res = Nothing
    End If
    Return res
  End Function

  ''' <summary>
  ''' Retrieves an object by it's identity.
  ''' </summary>
  ''' <param name="identity">The requested object's schema table identity.</param>
  ''' <param name="table">The resulting table view.</param>
  ''' <returns>True if the table view with defined key was found.</returns>
  Public Function TryGetTable(ByVal identity As IdentityBase, ByRef table As TableView) As Boolean
    Return TryGetTable(identity.Key, table)
  End Function

  ''' <summary>
  ''' Retrieves an object by it's key.
  ''' </summary>
  ''' <param name="key">The key of the required object.</param>
  ''' <param name="table">The resulting table view.</param>
  ''' <returns>True if the table view with defined key was found.</returns>
  Public Function TryGetTable(ByVal key As IdentityKey, ByRef table As TableView) As Boolean
    Dim res As Boolean
    Dim modelTable As Table
    Me.CheckDisposed()
    modelTable = _modelView.Model.Tables.Item(key)
    If Not modelTable Is Nothing Then
      res = Me.TryGetTable(modelTable.KeyValue, table)
    Else
      ' Nothing here is False, so an unknown identity key returns False without assigning the
      ' table argument.
      res = Nothing
    End If
    Return res
  End Function

  ''' <summary>
  ''' Retrieves an object by the model table.
  ''' </summary>
  ''' <param name="modelTable">The corresponding model table.</param>
  ''' <param name="table">The resulting table view.</param>
  ''' <returns>True if the table view with defined key was found.</returns>
  Public Function TryGetTable(ByVal modelTable As Table, ByRef table As TableView) As Boolean
    Return Me.TryGetTable(modelTable.KeyValue, table)
  End Function

  ''' <summary>
  ''' Retrieves an object by the table key.
  ''' </summary>
  ''' <param name="key">The key of the required object.</param>
  ''' <param name="table">The resulting table view.</param>
  ''' <returns>True if the table view with defined key was found.</returns>
  Public Function TryGetTable(ByVal key As TableKey, ByRef table As TableView) As Boolean
    Return Me.TryGetTable(key.Value, table)
  End Function

  ''' <summary>
  ''' Retrieves an object by it's key.
  ''' </summary>
  ''' <param name="tableKeyValue">The key of the required object.</param>
  ''' <param name="table">The resulting table view.</param>
  ''' <returns>True if the table view with defined key was found.</returns>
  Friend Function TryGetTable(ByVal tableKeyValue As Integer, ByRef table As TableView) As Boolean
    Dim res As Boolean
    Dim tableItem As TableView
    tableItem = Nothing
    Me.CheckDisposed()
    ' On a miss, or when the table is filtered out, the ByRef table argument is left as the caller
    ' passed it. Callers should test the return value, not the argument.
    If _inscopeTables.TryGetTable(tableKeyValue, tableItem) Then
      If _modelView.TableFilteringAllows(tableItem) Then
        table = tableItem
        res = True
      Else
        res = False
      End If
    Else
      res = False
    End If
    Return res
  End Function

#End Region

#Region "GetEnumerator methods"

  Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of TableView) Implements System.Collections.Generic.IEnumerable(Of TableView).GetEnumerator
    ' A new enumerator is built from the view on each call. It works from the view directly, not
    ' from the in-scope reference held by this collection.
    Return New FilteredInTableEnumerator(_modelView)
  End Function

  ''' <summary>
  ''' The non-generic interface forwards to the generic enumerator, so both give the same sequence.
  ''' </summary>
  Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function

#End Region

#Region "Dispose methods"

  ''' <summary>
  ''' Clean up any resources being used by the current object.
  ''' </summary>
  ''' <remarks>
  ''' Dispose invalidates the current object and releases all the resources currently 
  ''' used by it.
  ''' </remarks>
  Friend Sub obj_Dispose()
    ' A second call does nothing, so disposing more than once is harmless.
    If Not Me.IsDisposed Then
      If True Then
        ' Dispose managed resources
        _inscopeTables = Nothing
      End If

      ' Dispose unmanaged resources
      _modelView = Nothing

      ' Note that this instance has been disposed.
      _disposed = True
    End If
  End Sub

  ''' <summary>
  ''' Whether the resources of the current object had been disposed.
  ''' </summary>
  Public ReadOnly Property IsDisposed As Boolean
    Get
      Return _disposed
    End Get
  End Property

  ''' <summary>
  ''' Throws an System.ObjectDisposedException if this object
  ''' has been disposed previously.
  ''' </summary>
  Private Sub CheckDisposed()
    If Me.IsDisposed Then
      ' Every lookup calls this first. After obj_Dispose, the references to the view and the
      ' in-scope collection are Nothing, so lookups must stop here rather than fail on them.
      Throw New ObjectDisposedException(Me.GetType().FullName)
    End If
  End Sub

#End Region

End Class
End Namespace
