Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Represents a collection of <see cref="RowViewBucket"/>-objects.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class RowViewBucketCollection

        Private ReadOnly _bucketDictionary As Dictionary(Of TableKey, RowViewBucket)

        ''' <summary>
        ''' Creates a new instance of <see cref="RowViewBucketCollection"/>
        ''' </summary>
        Public Sub New()

            _bucketDictionary = New Dictionary(Of TableKey, RowViewBucket)

        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="RowViewBucketCollection"/> and adds the supplied
        ''' <see cref="RowView"/>-objects to their appropriate <see cref="RowViewBucket"/>s.
        ''' </summary>
        ''' <param name="rows">A collection of <see cref="RowView"/>s, typically the output from a database spatial
        ''' query, to be added to the resulting <see cref="RowViewBucketCollection"/></param>
        Public Sub New(rows As IEnumerable(Of RowView))

            Me.New

            Dim bucket As RowViewBucket = Nothing

            ' An empty sequence leaves the collection empty; Nothing is not accepted, as For Each
            ' over it throws.
            For Each row As RowView In rows
                ' On a hit, bucket is the existing bucket for this table; on a miss a new one is
                ' made, so each TableKey gets exactly one bucket. The first row seen for a table
                ' supplies that bucket's table.
                If Not _bucketDictionary.TryGetValue(row.TableKey, bucket) Then
                    bucket = New RowViewBucket(row.Table)


                    _bucketDictionary.Add(row.TableKey, bucket)
                End If

                bucket.Add(row)
            Next

        End Sub

        ''' <summary>
        ''' Returns the number of entities in this object. Called by the debugger to display more information
        ''' during debugging.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Shows the bucket count, not the number of rows.
                Return String.Format(My.Resources.DebuggerCountItems_Text, Count)
            End Get
        End Property

        ''' <summary>
        ''' Adds the provided object, which matches the specified key, to the object.
        ''' </summary>
        ''' <param name="key">The key of the element to add.</param>
        ''' <param name="item">The object to be added to the object. This object must be of the same type as the other objects in the object set.</param>
        Public Sub Add(key As TableKey, item As RowViewBucket)

            ' Dictionary.Add throws ArgumentException when the key is already present, so use
            ' Merge to combine buckets for the same table.
            _bucketDictionary.Add(key, item)

        End Sub

        ''' <summary>
        ''' Merges the specified <see cref="RowViewBucketCollection"/> with the current one.
        ''' </summary>
        ''' <param name="other">The <see cref="RowViewBucketCollection"/> to merge with.</param>
        Public Sub Merge(other As RowViewBucketCollection)
            For Each b1 In other._bucketDictionary
                ' Checking the key first keeps Add from throwing on a table both collections hold.
                If _bucketDictionary.ContainsKey(b1.Key) Then
                    Dim bucket = _bucketDictionary(b1.Key)
                    For Each row In b1.Value
                        ' Rows whose key the bucket already holds are skipped, so merging
                        ' overlapping results adds no duplicate rows.
                        If Not bucket.Contains(row.Key) Then
                            bucket.Add(row)
                        End If
                    Next
                Else
                    ' The other collection's bucket instance is stored, not a copy, so both
                    ' collections then share it and rows added later through one appear in the
                    ' other.
                    Add(b1.Key, b1.Value)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Determines whether a collection contains the provided <see cref="Identification.TableKey"/>.
        ''' </summary>
        ''' <param name="key">The <see cref="Identification.TableKey"/> to locate.</param>
        ''' <returns>
        ''' <c>true</c> if the collection contains an element with the specified key; otherwise, <c>false</c>.
        ''' </returns>
        Public ReadOnly Property Contains(key As TableKey) As Boolean
            Get
                Return _bucketDictionary.ContainsKey(key)
            End Get
        End Property

        ''' <summary>
        ''' Gets the count of <see cref="RowViewBucket"/>-objects in the collection.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                ' This counts buckets, one per distinct table, not rows.
                Return _bucketDictionary.Count
            End Get
        End Property

        ''' <summary>
        ''' From a specified <see cref="TableKey"/> returns the corresponding <see cref="RowViewBucket"/>.
        ''' </summary>
        ''' <param name="Key">The <see cref="TableKey"/> to search for.</param>
        Default Public ReadOnly Property Item(Key As TableKey) As RowViewBucket
            Get
                ' A missing key gives Nothing rather than the KeyNotFoundException the dictionary
                ' indexer would throw, so callers must check the result.
                If Contains(Key) Then
                    Return _bucketDictionary(Key)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns an unordered collection of all <see cref="RowViewBucket"/>-objects in the collection
        ''' as items.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of RowViewBucket)
            Get
                ' A new list is built on each call, so the result is a snapshot that does not
                ' follow later Add or Merge calls, and its order follows the dictionary and is not
                ' defined.
                Return New ReadOnlyCollection(Of RowViewBucket)(_mkList())
            End Get
        End Property

        ''' <summary>
        ''' Returns a <see cref="ReadOnlyCollection(Of RowViewBucket)"/>-object in ascending
        ''' or sortedByName order already. As the ordering of elements in a dictionary is unknown, this
        ''' function could be used in the future to return an ordered collection of 
        ''' <see cref="RowViewBucket"/>-objects without loading too many resources.
        ''' </summary>
        ''' <param name="Decending">If set to true, returns the elements in a descending order.</param>
        ''' <returns>a <see cref="ReadOnlyCollection(Of RowViewBucket)"/>-object in ascending
        ''' order already.</returns>
        Public ReadOnly Property ItemsSortedByName(Optional Decending As Boolean = False) As ReadOnlyCollection(Of RowViewBucket)
            Get
                Dim rwList = _mkList()

                rwList.Sort(AddressOf _sortByName)

                ' Descending order is the ascending result reversed, and List.Sort is not stable,
                ' so buckets that compare equal have no fixed relative order either way.
                If Decending Then rwList.Reverse()

                Return New ReadOnlyCollection(Of RowViewBucket)(rwList)
            End Get
        End Property

        ''' <summary>
        ''' Returns a <see cref="ReadOnlyCollection(Of RowViewBucket)"/>-object in ascending
        ''' or sortedByCount order already. As the ordering of elements in a dictionary is unknown, this
        ''' function could be used in the future to return an ordered collection of 
        ''' <see cref="RowViewBucket"/>-objects without loading too many resources.
        ''' </summary>
        ''' <param name="Decending">If set to true, returns the elements in a descending order.</param>
        ''' <returns>a <see cref="ReadOnlyCollection(Of RowViewBucket)"/>-object in ascending
        ''' order already.</returns>
        Public ReadOnly Property ItemsSortedByCount(Optional Decending As Boolean = False) As ReadOnlyCollection(Of RowViewBucket)
            Get
                Dim rwList = _mkList()

                rwList.Sort(AddressOf _sortByCount)

                If Decending Then rwList.Reverse()

                Return New ReadOnlyCollection(Of RowViewBucket)(rwList)
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of all <see cref="RowViewBucket"/>-objects in the collection
        ''' as items, that are ordered by the sum of quantity in a <see cref="ColumnView"/>-object,
        ''' provided as parameter. As the amount of unique values of any column could be far less than the number
        ''' of rows in a table (in case of an index, each value has a one-to-one relation to its containing row), this
        ''' could lead to a "performance-hit" when utilized.
        ''' </summary>
        ''' <param name="Decending">If set to true, returns the elements in a descending order.</param>
        ''' <returns>a <see cref="ReadOnlyCollection(Of RowViewBucket)"/>-object in ascending
        ''' order already</returns>
        Public ReadOnly Property ItemsSortedBySum(column As ColumnView, Optional Decending As Boolean = False) As ReadOnlyCollection(Of RowViewBucket)
            Get
                ' Each bucket keeps the result of CalculateSum, so this getter changes bucket
                ' state, and a later call with another column replaces the sums left here.
                For Each rw In _bucketDictionary.Values
                    rw.CalculateSum(column)
                Next

                Dim rwList = _mkList()

                ' The CalculateSum loop above must run first for the same column, because
                ' _sortBySum compares the Sum each bucket already holds rather than computing it.
                rwList.Sort(AddressOf _sortBySum)

                If Decending Then rwList.Reverse()

                Return New ReadOnlyCollection(Of RowViewBucket)(rwList)
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of <see cref="RowView"/>-objects from within the collection.
        ''' </summary>
        ''' <returns>RowViewCollection</returns>
        Public Function GetRowViews() As RowViewCollection
            Dim rwCollection As New RowViewCollection

            For Each bucket In _bucketDictionary.Values
                ' Rows are gathered bucket by bucket in dictionary order, so the order of the
                ' result across tables is not defined.
                rwCollection.Merge(bucket)
            Next

            Return rwCollection
        End Function

        ''' <summary>
        ''' Returns a collection of <see cref="TableView"/>-objects from within the collection.
        ''' </summary>
        ''' <param name="modelView">The <see cref="ModelView"/>-object, from which <see cref="TableView"/>-objects should be
        ''' retreived.</param>
        ''' <returns>TableViewCollection</returns>
        Public Function GetTableViews(modelView As ModelView) As TableViewCollection
            Dim tables As New TableViewCollection

            For Each tablename In _bucketDictionary.Keys
                ' One table view is added per bucket key, so the result holds one entry for each
                ' table that had rows here.
                tables.Add(modelView.InScopeTables(tablename))
            Next

            Return tables
        End Function

        ''' <summary>
        ''' Translates the <see cref="RowViewBucketCollection"/>-object to an ordinary list
        ''' of <see cref="RowViewBucket"/>-objects.
        ''' </summary>
        ''' <returns>List(Of RowViewBucket)</returns>
        Private Function _mkList() As List(Of RowViewBucket)

            Dim rwList As New List(Of RowViewBucket)

            For Each b In _bucketDictionary.Values
                rwList.Add(b)
            Next

            Return rwList

        End Function

        ''' <summary>
        ''' Sorts a generic list of <see cref="RowViewBucket"/>-objects by Name.
        ''' </summary>
        ''' <returns>Integer</returns>
        Private Shared Function _sortByName(a As Object, b As Object) As Integer
            Return DirectCast(a, RowViewBucket).Name.CompareTo(DirectCast(b, RowViewBucket).Name)
        End Function

        ''' <summary>
        ''' Sorts a generic list of <see cref="RowViewBucket"/>-objects by Count.
        ''' </summary>
        ''' <returns>Integer</returns>
        Private Shared Function _sortByCount(a As Object, b As Object) As Integer
            Return DirectCast(a, RowViewBucket).Count.CompareTo(DirectCast(b, RowViewBucket).Count)
        End Function

        ''' <summary>
        ''' Sorts a generic list of <see cref="RowViewBucket"/>-objects by Sum.
        ''' </summary>
        ''' <returns>Integer</returns>
        Private Shared Function _sortBySum(a As Object, b As Object) As Integer
            Return DirectCast(a, RowViewBucket).Sum.CompareTo(DirectCast(b, RowViewBucket).Sum)
        End Function

    End Class

End Namespace
