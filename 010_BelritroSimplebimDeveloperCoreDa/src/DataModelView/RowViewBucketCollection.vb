' Groups row views into buckets keyed by table key, one bucket per table, and hands them out as
' read-only lists, either in dictionary order or sorted by name, row count or a column sum. The
' constructor and Merge both fill the same dictionary, so a table never gets a second bucket.
' GetRowViews and GetTableViews turn the buckets back into a single row collection or into the
' model view's in-scope tables. ItemsSortedBySum first has each bucket compute its sum for the
' given column, and the sort then compares those computed values.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
  <DebuggerDisplay("{DebuggerDisplayValue}")>
  Public NotInheritable Class RowViewBucketCollection
    Private _list As Dictionary(Of TableKey, RowViewBucket)

    Public Sub New()
      _list = New Dictionary(Of TableKey, RowViewBucket)
    End Sub
    ''' <summary>
    ''' The bucket variable is reused across rows. TryGetValue fills it for a table already seen;
    ''' otherwise a new bucket named after the row's table is created and stored. So rows from
    ''' tables A, B, A end up in two buckets.
    ''' </summary>
    Public Sub New(rows As IEnumerable(Of RowView))
      Me.New
      Dim bucket As RowViewBucket = Nothing
      For Each row In rows
        If Not _list.TryGetValue(row.TableKey, bucket) Then
          bucket = New RowViewBucket(row.Table.Name)
          _list.Add(row.TableKey, bucket)
        End If
        bucket.Add(row)
      Next  'for each
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        Return String.Format("{0}", _list.Count)
      End Get
    End Property

    ''' <summary>
    ''' Throws if the key is already present, since Dictionary.Add rejects duplicate keys.
    ''' </summary>
    Public Sub Add(key As TableKey, item As RowViewBucket)
      _list.Add(key, item)
    End Sub

    ''' <summary>
    ''' When a table is in both collections, only rows whose key is not yet in this bucket are
    ''' copied. A table found only in the other collection has its bucket added as is.
    ''' </summary>
    Public Sub Merge(other As RowViewBucketCollection)
      For Each kvp As KeyValuePair(Of TableKey, RowViewBucket) In other._list
        If _list.ContainsKey(kvp.Key) Then
          Dim bucket As RowViewBucket = _list(kvp.Key)
          For Each row In kvp.Value
            If Not bucket.Contains(row.Key) Then bucket.Add(row)
          Next
        Else
          Me.Add(kvp.Key, kvp.Value)
        End If
      Next
    End Sub

    Public ReadOnly Property Contains(key As TableKey) As Boolean
      Get
        Return _list.ContainsKey(key)
      End Get
    End Property
    Public ReadOnly Property Count As Integer
      Get
        Return _list.Count
      End Get
    End Property

    ''' <summary>
    ''' Returns Nothing instead of throwing when the table has no bucket.
    ''' </summary>
    Public ReadOnly Property Item(Key As TableKey) As RowViewBucket
      Get
        If Contains(Key) Then Return _list(Key)
        Return Nothing
      End Get
    End Property
    Public ReadOnly Property Items As ReadOnlyCollection(Of RowViewBucket)
      Get
        Return New ReadOnlyCollection(Of RowViewBucket)(_getList())
      End Get
    End Property

    ''' <summary>
    ''' Sorts a fresh list from _getList, so the dictionary is never reordered. Descending order
    ''' just reverses the ascending result, and List.Sort does not keep equal names in their
    ''' original order.
    ''' </summary>
    Public ReadOnly Property ItemsSortedByName(Optional Decending As Boolean = False) As ReadOnlyCollection(Of RowViewBucket)
      Get
        Dim list As List(Of RowViewBucket) = _getList()
        list.Sort(AddressOf _compareByName)
        If Decending Then list.Reverse()
        Return New ReadOnlyCollection(Of RowViewBucket)(list)
      End Get
    End Property
    Public ReadOnly Property ItemsSortedByCount(Optional Decending As Boolean = False) As ReadOnlyCollection(Of RowViewBucket)
      Get
        Dim list As List(Of RowViewBucket) = _getList()
        ' compare counts
        list.Sort(AddressOf _compareByCount)
        If Decending Then list.Reverse()
        Return New ReadOnlyCollection(Of RowViewBucket)(list)
      End Get
    End Property
    ''' <summary>
    ''' CalculateSum must run on every bucket before sorting, because _compareBySum reads each
    ''' bucket's Sum property.
    ''' </summary>
    Public ReadOnly Property ItemsSortedBySum(column As ColumnView, Optional Decending As Boolean = False) As ReadOnlyCollection(Of RowViewBucket)
      Get
        For Each bucket In _list.Values
          bucket.CalculateSum(column)
        Next
        Dim list As List(Of RowViewBucket) = _getList()
        ' compare items
        list.Sort(AddressOf _compareBySum)
        If Decending Then list.Reverse()
        Return New ReadOnlyCollection(Of RowViewBucket)(list)
      End Get
    End Property

    Public Function GetRowViews() As RowViewCollection
      Dim result As New RowViewCollection
      For Each item As RowViewBucket In _list.Values
        result.Merge(item)
      Next
      Return result
    End Function

    ''' <summary>
    ''' Looks up each key in modelView.InScopeTables, giving one table view per bucket.
    ''' </summary>
    Public Function GetTableViews(modelView As ModelView) As TableViewCollection
      Dim result As New TableViewCollection
      For Each key As TableKey In _list.Keys
        result.Add(modelView.InScopeTables(key))
      Next
      Return result
    End Function

    Private Function _getList() As List(Of RowViewBucket)
      Dim result As New List(Of RowViewBucket)
      For Each item As RowViewBucket In _list.Values
        result.Add(item)
      Next
      Return result
    End Function
    Private Shared Function _compareByName(a As Object, b As Object) As Integer
      Return DirectCast(a, RowViewBucket).Name.CompareTo(DirectCast(b, RowViewBucket).Name)
    End Function
    Private Shared Function _compareByCount(a As Object, b As Object) As Integer
      Return DirectCast(a, RowViewBucket).Count.CompareTo(DirectCast(b,RowViewBucket).Count)
    End Function
    Private Shared Function _compareBySum(a As Object, b As Object) As Integer
      Return DirectCast(a, RowViewBucket).Sum.CompareTo(DirectCast(b, RowViewBucket).Sum)
    End Function

  End Class

End Namespace
