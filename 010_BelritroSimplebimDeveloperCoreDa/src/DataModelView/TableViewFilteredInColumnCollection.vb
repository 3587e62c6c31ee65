' Presents a TableView's in-scope columns restricted to those the parent reports as filtered in.
' Every keyed lookup, whether by string, identity, identity key, model column or column key, is
' reduced to an integer column key value. That value is then checked first against the cached
' in-scope collection and then against the parent's IsColumnFilteredIn. Enumeration comes from a
' FilteredInColumnEnumerator built on the parent, and Count and First both walk it. Dispose drops
' both references, after which keyed lookups throw ObjectDisposedException.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
Public Class TableViewFilteredInColumnCollection
    Implements IEnumerable(Of ColumnView)

#Region "Fields"

    ''' <summary>
    ''' The TableView whose filter decides membership; it is also the source of the model table used
    ''' to resolve keys.
    ''' </summary>
    Private _parent As TableView
    ''' <summary>
    ''' Taken from the parent's InScopeColumns at construction; a column missing here is never
    ''' returned, whatever the filter says.
    ''' </summary>
    Private _inscopeColumnCollection As TableViewInscopeColumnCollection

#End Region

#Region "Properties"

    Public ReadOnly Property Count As Integer
        Get
            ' Counts by a full enumeration rather than a stored size, so each call costs a pass;
            ' three filtered-in columns give 3.
            Dim c As Integer = 0
            For Each column As ColumnView In Me
                c += 1
            Next
            Return c
        End Get
    End Property

    Public ReadOnly Property First As ColumnView
        Get
            ' Returns the first column the enumerator yields, or Nothing when it yields none.
            For Each column As ColumnView In Me
                Return column
            Next
            Return Nothing
        End Get
    End Property

#End Region

#Region "TableViewInColumn collection"

    ''' <summary>
    ''' Gets the item (ColumnView) for the key
    ''' </summary>
    Default Public ReadOnly Property Column(key As String) As ColumnView
        Get
            CheckUndisposed()
            ' When the model table returns Nothing for the key, the indexer returns Nothing
            ' instead of throwing.
            Dim tableviewKey As ColumnBase = _parent.ModelTable.Columns(key)
            If tableviewKey IsNot Nothing Then
                Return GetColumn(tableviewKey.KeyValue)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Default Public ReadOnly Property Column(identity As IdentityBase) As ColumnView
        Get
            ' Forwards to the overload that matches the type of identity.Key.
            Return Column(identity.Key)
        End Get
    End Property

    Default Public ReadOnly Property Column(key As IdentityKey) As ColumnView
        Get
            CheckUndisposed()
            Dim modelColumn As ColumnBase = _parent.ModelTable.Columns(key)
            If modelColumn IsNot Nothing Then
                Return GetColumn(modelColumn.KeyValue)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Default Public ReadOnly Property Column(modelColumn As ColumnBase) As ColumnView
        Get
            ' The disposal check happens inside GetColumn.
            Return GetColumn(modelColumn.KeyValue)
        End Get
    End Property

    Default Public ReadOnly Property Column(key As ColumnKey) As ColumnView
        Get
            Return GetColumn(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Central lookup: the column must be both in scope and filtered in. An in-scope column that
    ''' the filter excludes gives Nothing, just as an unknown key does.
    ''' </summary>
    Friend Function GetColumn(columnKeyValue As Integer) As ColumnView
        CheckUndisposed()
        With _inscopeColumnCollection
            Dim column As ColumnView = Nothing
            If .TryGetColumn(columnKeyValue, column) Then
                If _parent.IsColumnFilteredIn(column) Then
                    Return column
                End If
            End If
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks whether the collection contains a column that is part of
    ''' the 'defined' collection.
    ''' </summary>
    Public Function Contains(key As String) As Boolean
        CheckUndisposed()
        Dim column As ColumnBase = _parent.ModelTable.Columns(key)
        If column IsNot Nothing Then
            Return ContainsColumn(column.KeyValue)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks whether the collection contains a column that is part of
    ''' the 'defined' collection.
    ''' </summary>
    Public Function Contains(identity As IdentityBase) As Boolean
        Return Contains(identity.Key)
    End Function

    ''' <summary>
    ''' Checks whether the collection contains a column that is part of
    ''' the 'defined' collection.
    ''' </summary>
    Public Function Contains(key As IdentityKey) As Boolean
        CheckUndisposed()
        Dim column As ColumnBase = _parent.ModelTable.Columns(key)
        If column IsNot Nothing Then
            Return ContainsColumn(column.KeyValue)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks whether the collection contains a column that is part of
    ''' the 'defined' collection.
    ''' </summary>
    Public Function Contains(column As ColumnBase) As Boolean
        Return ContainsColumn(column.KeyValue)
    End Function

    ''' <summary>
    ''' Checks whether the collection contains a column that is part of
    ''' the 'defined' collection.
    ''' </summary>
    Public Function Contains(key As ColumnKey) As Boolean
        Return ContainsColumn(key.Value)
    End Function

    ''' <summary>
    ''' Membership is defined by GetColumn, so Contains and the indexers give the same answer for
    ''' the same key.
    ''' </summary>
    Friend Function ContainsColumn(columnKeyValue As Integer) As Boolean
        Return (GetColumn(columnKeyValue) IsNot Nothing)
    End Function

    Public Function TryGetColumn(key As String, ByRef column As ColumnView) As Boolean
        CheckUndisposed()
        ' This resolves the string through the model table exactly as the indexer does; an
        ' unresolved key returns False and leaves column unset.
        Dim tableviewKey As ColumnBase = _parent.ModelTable.Columns(key)
        If tableviewKey IsNot Nothing Then
            Return TryGetColumn(tableviewKey.KeyValue, column)
        Else
            Return False
        End If
    End Function

    Public Function TryGetColumn(identity As IdentityBase, ByRef column As ColumnView) As Boolean
        Return TryGetColumn(identity.Key, column)
    End Function

    Public Function TryGetColumn(key As IdentityKey, ByRef column As ColumnView) As Boolean
        CheckUndisposed()
        Dim tableviewKey As ColumnBase = _parent.ModelTable.Columns(key)
        If tableviewKey IsNot Nothing Then
            Return TryGetColumn(tableviewKey.KeyValue, column)
        Else
            Return False
        End If
    End Function

    Public Function TryGetColumn(modelColumn As ColumnBase, ByRef column As ColumnView) As Boolean
        Return TryGetColumn(modelColumn.KeyValue, column)
    End Function

    Public Function TryGetColumn(key As ColumnKey, ByRef column As ColumnView) As Boolean
        Return TryGetColumn(key.Value, column)
    End Function

    ''' <summary>
    ''' The ByRef column is assigned only on success and is left untouched when False is returned,
    ''' so callers should test the return value.
    ''' </summary>
    Friend Function TryGetColumn(columnKeyValue As Integer, ByRef column As ColumnView) As Boolean
        Dim inscopeColumn As ColumnView = Nothing
        CheckUndisposed()
        If _inscopeColumnCollection.TryGetColumn(columnKeyValue, inscopeColumn) Then
            If _parent.IsColumnFilteredIn(inscopeColumn) Then
                column = inscopeColumn
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through the collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of ColumnView) Implements IEnumerable(Of ColumnView).GetEnumerator
        ' The enumerator is built from the parent rather than from the in-scope collection, and
        ' this call performs no disposal check.
        Return New FilteredInColumnEnumerator(_parent)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

#Region "IDisposable"

    ''' <summary>
    ''' Safe to call repeatedly, since a second call does nothing. Clearing the references makes
    ''' later keyed lookups throw through CheckUndisposed.
    ''' </summary>
    Friend Sub Dispose()
        If Not Me.IsDisposed Then
            _inscopeColumnCollection = Nothing
            _parent = Nothing
            _IsDisposed = True
        End If
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _IsDisposed
        End Get
    End Property

    Private Sub CheckUndisposed()
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End If
    End Sub

#End Region

#Region "Constructor"

    Friend Sub New(parent As TableView)
        _parent = parent
        ' Reads InScopeColumns from parent immediately, so parent must not be Nothing. The
        ' collection object is cached, so later replacement of that object on the parent is not
        ' seen here.
        _inscopeColumnCollection = _parent.InScopeColumns
    End Sub

#End Region

End Class
End Namespace
