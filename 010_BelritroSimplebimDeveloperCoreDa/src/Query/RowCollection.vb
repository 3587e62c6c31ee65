Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
  ''' <summary>
  ''' A generic collection of <see cref="DataModel.Row">Rows</see> that provides O(1) lookup by keyvalue
  ''' </summary>
  Public Class RowCollection
    Implements IEquatable(Of RowCollection)
    Implements IEnumerable(Of Row)

    ''' <summary>
    ''' Keyed by Row.KeyValue, so the collection holds at most one row per key value.
    ''' </summary>
    Private dict As Dictionary(Of Integer, Row)
#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New()
      dict = New Dictionary(Of Integer, Row)()
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="seed">A collection of rows with which to initialise this collection</param>
    Public Sub New(seed As IEnumerable(Of Row))
      dict = New Dictionary(Of Integer, Row)
      If seed IsNot Nothing Then
        For Each row In seed
          ' Nothing and disposed rows are skipped here, although Add itself only skips Nothing.
          If row IsNot Nothing AndAlso Not row.IsDisposed Then Add(row)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="seed">A <see cref="Row"/> with which to initialise this collection</param>
    Public Sub New(seed As Row)
      dict = New Dictionary(Of Integer, Row)
      If seed IsNot Nothing AndAlso Not seed.IsDisposed Then Add(seed)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="seed">A <see cref="DataModel.CellValues.ReferenceValueList"/> with which to initialise this collection</param>
    ''' <param name="model">The <see cref="Model"/> containing the references</param>
    Public Sub New(seed As DataModel.CellValues.ReferenceValueList, model As Model)
      dict = New Dictionary(Of Integer, Row)
      ' Unlike the other constructors, seed is used without a Nothing check, so it must not be
      ' Nothing.
      For Each row In seed.Rows(model)
        If row IsNot Nothing AndAlso Not row.IsDisposed Then Add(row)
      Next
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the number of keys in this collection
    ''' </summary>
    Public ReadOnly Property Count As Integer
      Get
        Return dict.Count
      End Get
    End Property

    ''' <summary>
    ''' Gets the first element in the collection
    ''' </summary>
    ''' <remarks>This property is slightly more efficient than using LINQ for this purpose</remarks>
    Public ReadOnly Property First As Row
      Get
        ' Returns Nothing when the collection is empty. Which row counts as first depends on the
        ' Dictionary's enumeration order, which is not defined.
        If dict.Count = 0 Then Return Nothing
        Dim kvp As KeyValuePair(Of Integer, Row) = dict.First()
        Return kvp.Value
      End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Adds the elements of the specified collection to the current collection
    ''' </summary>
    ''' <param name="other">The collection whose elements may be added to the end of the current collection</param>
    Public Sub Add(other As IEnumerable(Of Row))
      For Each item In other
        Add(item)
      Next
    End Sub

    ''' <summary>
    ''' Adds the specified item to the collection
    ''' </summary>
    ''' <param name="item">The item.</param>
    Public Sub Add(item As Row)
      ' A Nothing item is ignored. If the key is already present the existing row is kept and the
      ' new one is dropped, so the first row added for a key wins.
      If item IsNot Nothing AndAlso Not dict.ContainsKey(item.KeyValue) Then dict.Add(item.KeyValue, item)
    End Sub

    ''' <summary>
    ''' Determines whether this collection contains the specified row
    ''' </summary>
    ''' <param name="item">The row.</param>
    ''' <returns><c>true</c> if this collection contains the row, <c>false</c> otherwise</returns>
    Default Public ReadOnly Property Contains(item As Row) As Boolean
      Get
        ' item must not be Nothing, because its KeyValue is read directly.
        Return dict.ContainsKey(item.KeyValue)
      End Get
    End Property

    ''' <summary>
    ''' Determines whether this collection contains a row with the specified key
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <returns>N/A</returns>
    ''' <remarks>This method is included for efficiency (avoiding auto-boxing)</remarks>
    Default Public ReadOnly Property Contains(key As RowKey) As Boolean
      Get
        Return dict.ContainsKey(key.Value)
      End Get
    End Property

    ''' <summary>
    ''' Determines whether this collection contains a row with the specified key value
    ''' </summary>
    ''' <param name="keyValue">The key value.</param>
    ''' <returns>N/A</returns>
    ''' <remarks>This method is included for efficiency (avoiding auto-boxing)</remarks>
    <CLSCompliant(False)>
    Friend ReadOnly Property ContainsKey(keyValue As Integer) As Boolean
      Get
        ' Takes the raw integer key, the same value RowKey.Value and Row.KeyValue supply.
        Return dict.ContainsKey(keyValue)
      End Get
    End Property

    ''' <summary>
    ''' The row with the key value; Nothing when the collection holds none (the read-only view's
    ''' indexers read it).
    ''' </summary>
    Friend ReadOnly Property RowByKeyValue(keyValue As Integer) As Row
      Get
        Dim row As Row = Nothing
        dict.TryGetValue(keyValue, row)
        Return row
      End Get
    End Property

    ''' <summary>
    ''' Determines whether this collection contains a row with the specified key
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <returns>N/A</returns>
    Public ReadOnly Property ContainsKey(key As RowKey) As Boolean
      Get
        Return dict.ContainsKey(key.Value)
      End Get
    End Property

    ''' <summary>
    ''' Returns a read-only version of this collection
    ''' </summary>
    ''' <returns>N/A</returns>
    Public ReadOnly Property AsReadOnly As RowReadOnlyCollection
      Get
        Return New RowReadOnlyCollection(Me)
      End Get
    End Property

    ''' <summary>
    ''' Removes a row with the specified keyvalue from this collection
    ''' </summary>
    ''' <param name="keyValue">The keyvalue.</param>
    ''' <returns><c>true</c> if the row was removed, <c>false</c> otherwise</returns>
    <CLSCompliant(False)>
    Friend Function Remove(keyValue As Integer) As Boolean
      Return dict.Remove(keyValue)
    End Function

    ''' <summary>
    ''' Removes the specified row from this collection
    ''' </summary>
    ''' <param name="item">The row.</param>
    ''' <returns><c>true</c> if the row was removed, <c>false</c> otherwise</returns>
    Public Function Remove(item As Row) As Boolean
      ' item must not be Nothing. Any row with the same key value is removed, even if it is a
      ' different instance.
      Return dict.Remove(item.KeyValue)
    End Function

    ''' <summary>
    '''  Removes a row with the specified value from this collection
    ''' </summary>
    ''' <param name="key">The value.</param>
    ''' <returns><c>true</c> if the row was removed, <c>false</c> otherwise</returns>
    ''' <remarks>Use this method of removing rows for the best performance</remarks>
    Public Function Remove(key As RowKey) As Boolean
      Return dict.Remove(key.Value)
    End Function

    ''' <summary>
    ''' Removes all rows from the collection
    ''' </summary>
    Public Sub Clear()
      dict.Clear()
    End Sub
#End Region

#Region "Set operations"
    ''' <summary>
    ''' Merges a collection into this collection
    ''' </summary>
    ''' <param name="other">The collection to be merged with this collection</param>
    Public Sub Merge(other As RowCollection)
      For Each kvp In other.dict
        ' On a key clash the row already in this collection is kept.
        If Not dict.ContainsKey(kvp.Key) Then dict.Add(kvp.Key, kvp.Value)
      Next
    End Sub

    ''' <summary>
    ''' Merges a read-only collection into this collection
    ''' </summary>
    ''' <param name="other">The read-only collection to be merged with this collection</param>
    Public Sub Merge(other As RowReadOnlyCollection)
      Merge(other.Collection)
    End Sub

    ''' <summary>
    ''' Merges the rows in a generic collection into this collection
    ''' </summary>
    ''' <param name="other">The collection of rows to be merged with this collection</param>
    Public Sub Merge(other As IEnumerable(Of Row))
      For Each row In other
        ' On a key clash the row already in this collection is kept. Items are read for their
        ' KeyValue without a Nothing check.
        If Not dict.ContainsKey(row.KeyValue) Then dict.Add(row.KeyValue, row)
      Next
    End Sub

    ''' <summary>
    ''' Subtracts a collection from this collection
    ''' </summary>
    ''' <param name="other">The collection of rows to be subtracted from this collection</param>
    Public Sub Subtract(other As RowCollection)
      For Each kvp In other.dict
        ' Only keys matter: any row with the same key value is removed. Keys not present are
        ' ignored.
        dict.Remove(kvp.Key)
      Next
    End Sub

    ''' <summary>
    ''' Subtracts a collection from this collection
    ''' </summary>
    ''' <param name="other">The collection of rows to be subtracted from this collection</param>
    Public Sub Subtract(other As RowReadOnlyCollection)
      Subtract(other.Collection)
    End Sub

    ''' <summary>
    ''' Subtracts a generic collection from this collection
    ''' </summary>
    ''' <param name="other">The collection of rows to be subtracted from this collection</param>
    Public Sub Subtract(other As IEnumerable(Of Row))
      For Each row In other
        ' Removal is by key value only. Keys not present are ignored.
        dict.Remove(row.KeyValue)
      Next
    End Sub

    ''' <summary>
    ''' In-place intersection
    ''' </summary>
    ''' <param name="other">The collection to be intersected</param>
    ''' <remarks>The destination collection (the collection whose intersection is being formed) may or may not be larger than the source collection</remarks>
    Public Sub Intersect(other As RowCollection)
      Dim keys As New List(Of Integer)
      ' Keys are gathered first and removed afterwards because removing from a Dictionary while
      ' enumerating its Keys throws InvalidOperationException.
      For Each key In dict.Keys
        If Not other.dict.ContainsKey(key) Then keys.Add(key)
      Next
      For Each key In keys
        dict.Remove(key)
      Next
    End Sub

    ''' <summary>
    ''' In-place intersection
    ''' </summary>
    ''' <param name="other">The collection to be intersected</param>
    ''' <remarks>The destination collection (the collection whose intersection is being formed) may or may not be larger than the source collection</remarks>
    Public Sub Intersect(other As RowReadOnlyCollection)
      Intersect(other.Collection)
    End Sub

    ''' <summary>
    ''' Calculates the intersection of this collection with another collection and places the result in a new collection
    ''' </summary>
    ''' <param name="other">The second collection</param>
    ''' <returns>The intersection of this collection and the other collection</returns>
    ''' <remarks>The longer collection will be treated as the destination, and the shorted collection as the source, regardless of which collection calls the method and which collection is passed as the parameter. Order therefore may vary, but elements will always
    ''' respect uniqueness</remarks>
    Public Function GetIntersection(other As RowCollection) As RowCollection
      ' Loops over the smaller collection and looks each key up in the larger one, so the cost
      ' follows the smaller count. With 10 rows here and 3 in other, only 3 lookups run.
      Dim row As Row
      Dim key As Integer
      ' Result rows are always taken from the larger collection, and from other when the counts
      ' are equal. Where both hold different Row instances for one key, this decides which
      ' instance is returned.
      If Count > other.Count Then
        Dim col As New RowCollection
        For Each key In other.dict.Keys
          If dict.TryGetValue(key, row) Then col.Add(row)
        Next
        Return col
      Else
        Dim col As New RowCollection
        For Each key In dict.Keys
          If other.dict.TryGetValue(key, row) Then col.Add(row)
        Next
        Return col
      End If
    End Function

#End Region

    ''' <summary>
    ''' Returns a collection of 3D actor keys based on the reference geometry of these rows
    ''' </summary>
    ''' <returns>An <see cref="Actor3DKeyCollection" /></returns>
    Public Function ActorKeys() As Actor3DKeyCollection
      Dim col As New Actor3DKeyCollection
      For Each row In dict.Values
        ' Rows without reference geometry add nothing. Keys shared by several rows are merged into
        ' one collection.
        If row.HasReferenceGeometry3D Then col.Merge(row.ReferenceGeometry3D)
      Next
      Return col
    End Function

    Public Function GetApplicableTables() As TableCollection
      Return New TableCollection(Me)
    End Function

    ''' <summary>
    ''' Returns a collection of references (<see cref="DataModel.CellValues.ReferenceValue"/>) based on the KeyValues of the rows in this collection
    ''' </summary>
    ''' <returns>A <see cref="DataModel.CellValues.ReferenceValueList" /></returns>
    Public Function GetReferences() As DataModel.CellValues.ReferenceValueList
      Dim col As New DataModel.CellValues.ReferenceValueList
      For Each row In dict.Values
        ' Adds one reference per row, in the dictionary's enumeration order.
        col.Add(row.Reference)
      Next
      Return col
    End Function

    ''' <summary>
    ''' Returns a shallow copy of this collection
    ''' </summary>
    ''' <returns>N/A</returns>
    Public Function Clone() As RowCollection
      ' Uses the IEnumerable constructor, so disposed rows are left out and the clone can hold
      ' fewer rows than this collection. The Row instances themselves are shared, not copied.
      Return New RowCollection(Me)
    End Function

    ''' <summary>
    ''' Returns a new collection of <see cref="RowBucket"/> based on the original collection
    ''' </summary>
    Public Function GetBucketsByTable() As Dictionary(Of Table, RowBucket)
      ' This local dict hides the field of the same name. From here on, dict means the
      ' table-to-bucket map.
      Dim dict As New Dictionary(Of Table, RowBucket)
      Dim bucket As RowBucket = Nothing
      For Each row In Me
        ' Groups rows by their Table. Each bucket is created on the first row seen for that table
        ' and is named after the table.
        If Not dict.TryGetValue(row.Table, bucket) Then
          bucket = New RowBucket(row.Table.Name)
          dict.Add(row.Table, bucket)
        End If
        bucket.Add(row)
      Next
      Return dict
    End Function

#Region "IEquatable"
    ''' <summary>
    ''' Determines whether two collections are equal
    ''' </summary>
    ''' <param name="obj">The collection to be compared with this collection</param>
    ''' <returns><c>true</c> if the collections are equal, <c>false</c> otherwise</returns>
    ''' <remarks>Two collections are considered equal if they contain the same items (irrespective of order)</remarks>
    Public Overrides Function Equals(obj As Object) As Boolean
      ' Returns False when obj is Nothing, because TypeOf Nothing is RowCollection is False.
      If TypeOf obj Is RowCollection Then Return Equals(CType(obj, RowCollection)) Else Return False
    End Function

    ''' <summary>
    ''' Determines whether two collections are equal
    ''' </summary>
    ''' <param name="other">The collection to be compared with this collection</param>
    ''' <returns><c>true</c> if the collections are equal, <c>false</c> otherwise</returns>
    ''' <remarks>Two collections are considered equal if they contain the same items (irrespective of order)</remarks>
    Public Overloads Function Equals(other As RowCollection) As Boolean Implements IEquatable(Of RowCollection).Equals
      ' Compares key sets only, not Row instances. Every key here must be in other, and the
      ' equal-count check then rules out extra keys in other.
      For Each item In dict.Keys
        If Not other.dict.ContainsKey(item) Then Return False
      Next
      Return other.Count = Count
    End Function
#End Region

#Region "IEnumerable(Of T)"
    Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
      ' Yields the stored rows in Dictionary order. Changing the collection while it is being
      ' enumerated throws.
      Return dict.Values.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function
#End Region

  End Class
End Namespace
