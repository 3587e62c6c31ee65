Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
''' <summary>
''' Represents a collection of <see cref="Table"/> objects indexed by a unique identifier in 
''' its property <see cref="Table.Key"/>
''' </summary>
Public NotInheritable Class TableCollection
    Implements IEquatable(Of TableCollection)
    Implements IEnumerable(Of Table)

    ''' <summary>
    ''' Each table is stored under its integer KeyValue, so the collection never holds two tables
    ''' with the same key.
    ''' </summary>
    Private ReadOnly _dictionary As Dictionary(Of Integer, Table)

#Region " CONSTRUCTOR METHODS "
    ''' <summary> Standard constructor </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New() 
        _dictionary = New Dictionary(Of Integer, Table)()
    End Sub

    ''' <summary> Construct a collection with one table </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New(seed As Table) 
        _dictionary = New Dictionary(Of Integer, Table)()
        _dictionary.Add(seed.KeyValue, seed)
    End Sub

    ''' <summary> Create a collection of tables from all tables of the given collection of rows </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New(seed As RowCollection) 
        _dictionary = New Dictionary(Of Integer, Table)()
        ' A missing row collection gives an empty collection rather than an error.
        If seed Is Nothing Then
            Return
        End If
        For Each row In seed
            ' Many rows share one table, so only the first row seen for each table key adds an
            ' entry. For example, five rows from two tables give a count of 2.
            If Not _dictionary.ContainsKey(row.TableKeyValue) Then
                _dictionary.Add(row.TableKeyValue, row.Table)
            End If
        Next
    End Sub

#End Region
    ''' <summary>
    ''' Add <paramref name="other"/> into this collection
    ''' </summary>
    ''' <param name="other">The other collection</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Merge(other As IEnumerable(Of Table))
        For Each table In other
            ' A table whose key is already present is skipped, and the existing entry is kept
            ' rather than replaced.
            If Not _dictionary.ContainsKey(table.KeyValue) Then
                _dictionary.Add(table.KeyValue, table)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Return a read only collection to expose this collection.
    ''' A read only collection will not allow any collection to be added or removed.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function AsReadOnly() As TableReadOnlyCollection
        Return New TableReadOnlyCollection(Me)
    End Function
    ''' <summary>Returns the number of tables contained in this collection</summary>
    Public ReadOnly Property Count() As Integer
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _dictionary.Count
        End Get
    End Property
    ''' <summary>
    ''' Find a table in this collection using its <see cref="key"/>.
    ''' </summary>
    ''' <param name="key">The key to be found</param>
    ''' <returns>True if the key is found in this collection, otherwise false.</returns>
    Default Public ReadOnly Property ContainsKey(key As TableKey) As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            ' As the default property, indexing by a key returns whether that key is present, not
            ' the table.
            Return _dictionary.ContainsKey(key.Value)
        End Get
    End Property

    ''' <inheritdoc cref="ContainsKey"/>
    Public ReadOnly Property Contains(item As Table) As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _dictionary.ContainsKey(item.KeyValue)
        End Get
    End Property

    ''' <inheritdoc cref="ContainsKey"/>
    Public ReadOnly Property Contains(key As TableKey) As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _dictionary.ContainsKey(key.Value)
        End Get
    End Property

    Public ReadOnly Property Contains(keyValue As Integer) As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _dictionary.ContainsKey(keyValue)
        End Get
    End Property


    ''' <summary>
    ''' Adds an item to this ICollection.
    ''' </summary>
    ''' <param name="item">The item to add to the ICollection.</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Add(item As Table)
        ' Unlike Merge, a duplicate key here throws an ArgumentException from the dictionary.
        _dictionary.Add(item.KeyValue, item)
    End Sub

    ''' <summary>
    ''' Search a table in this collection using its <see cref="key"/>.
    ''' </summary>
    ''' <param name="key">The key to be searched.</param>
    ''' <param name="item">The object to get the retrieved value.</param>
    ''' <returns>
    ''' True if the <paramref name="item"/> was found with provided 
    ''' key successfully.
    ''' </returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function TryGetItem(key As TableKey, ByRef item As Table) As Boolean
        ' When the key is absent, item is set to Nothing and the result is False.
        Return _dictionary.TryGetValue(key.Value, item)
    End Function

    ''' <summary>
    ''' Removes the first occurrence of the specified item from this ICollection.
    ''' </summary>
    ''' <param name="item">The item to remove from the ICollection.</param>
    ''' <returns>
    ''' True if item is successfully removed, otherwise false.
    ''' This method also returns false if item was not found in the ICollection.
    ''' </returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function Remove(item As Table) As Boolean
        ' Removal is by key, so any entry with the same KeyValue is removed, even if it is a
        ' different Table instance.
        Return _dictionary.Remove(item.KeyValue)
    End Function

    ''' <summary>
    ''' Removes all items in this collection.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Clear()
        _dictionary.Clear()
    End Sub

    ''' <summary>
    ''' Perform a copy of this collection
    ''' </summary>
    ''' <returns>A new collection that represent the same collection</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function Clone() As TableCollection
        Dim table As New TableCollection()
        ' Each table is added as it is, so only the collection is new. Adding to or removing from
        ' the clone leaves this collection unchanged.
        For Each item In Me
            table.Add(item)
        Next

        Return table
    End Function

#Region " COMPARISON OPERATIONS "
    ''' <summary>
    ''' Checks equality of this collection to the object <paramref name="obj"/>.
    ''' This method internally call <seealso cref="Equals(TableCollection)"/>
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Any other type, including Nothing, compares unequal.
        If TypeOf obj Is TableCollection Then
            Return Equals(DirectCast(obj, TableCollection))
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns a hash code built from the keys of this collection, independent of their order.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = 0
        For Each keyValue In _dictionary.Keys
            hash = hash Xor keyValue.GetHashCode()
        Next
        Return hash
    End Function

    ''' <summary>
    ''' Checks equality of this collection to other collection of table.
    ''' </summary>
    ''' <param name="other">The collection to be compared with</param>
    ''' <returns>True if both are collecting the same elements, false otherwise</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overloads Function Equals(other As TableCollection) As Boolean Implements IEquatable(Of TableCollection).Equals
        Dim table As Table

        ' Keys are unique on both sides, so equal counts plus every key of this collection found
        ' in the other means the two hold the same key set. Table contents are not compared.
        If other.Count <> Count Then
            Return False
        End If

        ' check lhs of the same table exists in rhs
        For Each table In Me
            If Not other.Contains(table) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <inheritdoc/>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
        ' Changing the collection while enumerating makes the dictionary's enumerator throw an
        ' InvalidOperationException.
        Return _dictionary.Values.GetEnumerator()
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator
    End Function
#End Region

End Class
End Namespace
