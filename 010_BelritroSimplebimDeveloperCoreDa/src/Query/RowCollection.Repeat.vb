' Holds a set of Row objects keyed by each row's integer KeyValue, so a row with a given key is
' stored at most once and the first one added wins. The constructors, Add and Merge feed the
' dictionary. Contains, Remove and Subtract look entries up by key, not by object identity.
' Intersect, GetIntersection and Equals compare collections by key sets only. Enumeration and the
' extract methods read the stored rows.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query

    Public Class RowCollection
        Implements IEquatable(Of RowCollection)
        Implements IEnumerable(Of Row)

        ''' <summary>
        ''' Maps each row's KeyValue to the row; RowKey.Value is used as the same key, so rows and
        ''' keys can be looked up against each other.
        ''' </summary>
        Private _rows As New Dictionary(Of Integer, Row)

        Public Sub New()

        End Sub

        Public Sub New(ByVal seed As IEnumerable(Of Row))

            ' Nothing and disposed rows are skipped here, and Clone goes through this constructor,
            ' so a clone leaves out rows that have since been disposed.
            For Each item In seed
                If Not item Is Nothing AndAlso Not item.IsDisposed Then
                    Me.Add(item)
                End If
            Next

        End Sub

        Public Sub New(ByVal seed As Row)

            Me.New

            Me.Add(seed)

        End Sub

        Public Sub New(ByVal seed As ReferenceValueList, model As Model)

            ' Only the items that seed.Rows yields for the given model are added, and Nothing
            ' entries are dropped.
            For Each key In seed.Rows(model)
                If Not key Is Nothing Then
                    Me.Add(key)
                End If
            Next

        End Sub

#Region "Properties"

        Public ReadOnly Property Count As Integer
            Get
                Return _rows.Count
            End Get
        End Property

        Public ReadOnly Property First As Row
            Get
                ' Dictionary makes no ordering promise, so this is whichever row enumeration
                ' happens to yield first, not necessarily the first one added.
                If _rows.Count = 0 Then Return Nothing

                Return _rows.First.Value
            End Get
        End Property

#End Region

#Region "Add"

        Public Overloads Sub Add(ByVal other As IEnumerable(Of Row))

            For Each item In other
                Me.Add(item)
            Next

        End Sub

        Public Overloads Sub Add(ByVal item As Row)

            If Not item Is Nothing Then
                ' A duplicate key is ignored rather than replacing the stored row, which keeps the
                ' original object.
                If Not _rows.ContainsKey(item.KeyValue) Then
                    _rows.Add(item.KeyValue, item)
                End If
            End If


        End Sub

#End Region

#Region "Contains"

        Default Public ReadOnly Property Contains(ByVal item As Row) As Boolean
            Get
                ' A different Row object with the same KeyValue counts as contained.
                Return _rows.ContainsKey(item.KeyValue)
            End Get
        End Property

        Default Public ReadOnly Property Contains(ByVal key As RowKey) As Boolean
            Get
                Return _rows.ContainsKey(key.Value)
            End Get
        End Property

        Public ReadOnly Property ContainsKey(ByVal key As RowKey) As Boolean
            Get
                Return _rows.ContainsKey(key.Value)
            End Get
        End Property

#End Region

#Region "Return As ReadOnly"

        Public ReadOnly Property AsReadOnly As RowReadOnlyCollection
            Get
                Return New RowReadOnlyCollection(Me)
            End Get
        End Property

#End Region

#Region "Remove"

        Public Overloads Function Remove(ByVal item As Row) As Boolean

            ' Returns False when no row with that key is stored.
            Return _rows.Remove(item.KeyValue)

        End Function

        Public Overloads Function Remove(ByVal key As RowKey) As Boolean

            Return _rows.Remove(key.Value)

        End Function

        Public Sub Clear()
            _rows.Clear()
        End Sub

#End Region

#Region "Merge"

        Public Sub Merge(ByVal other As RowCollection)

            ' Reads the other collection's dictionary directly; on a key clash the row already
            ' stored here is kept.
            For Each entry In other._rows
                If Not _rows.ContainsKey(entry.Key) Then
                    _rows.Add(entry.Key, entry.Value)
                End If
            Next

        End Sub

#End Region

#Region "Subtract"

        Public Sub Subtract(ByVal other As RowCollection)
            For Each entry In other._rows
                ' Keys missing here are ignored by Dictionary.Remove.
                _rows.Remove(entry.Key)
            Next
        End Sub

        Public Sub Subtract(ByVal other As IEnumerable(Of Row))
            For Each entry In other
                _rows.Remove(entry.KeyValue)
            Next
        End Sub

#End Region

#Region "Intersection"

        Public Sub Intersect(ByVal other As RowCollection)
            ' Keys are collected first because removing from _rows while enumerating its Keys
            ' would make the enumerator throw.
            Dim removeList As New List(Of Integer)

            For Each key In _rows.Keys
                If Not other._rows.ContainsKey(key) Then
                    removeList.Add(key)
                End If
            Next

            For Each key In removeList
                _rows.Remove(key)
            Next
        End Sub

        Public Function GetIntersection(ByVal other As RowCollection) As RowCollection
            Dim result As New RowCollection
            Dim found As Row = Nothing

            ' Loops over the smaller collection and probes the larger. The row objects taken
            ' therefore depend on the sizes. If this has 5 rows and other has 3, the rows come
            ' from this collection. If the sizes are equal or this one is smaller, they come from
            ' other.
            If _rows.Count > other._rows.Count Then
                For Each key In other._rows.Keys
                    If Me._rows.TryGetValue(key, found) Then
                        result.Add(found)
                    End If
                Next
            Else
                For Each key In _rows.Keys
                    If other._rows.TryGetValue(key, found) Then
                        result.Add(found)
                    End If
                Next
            End If

            Return result
        End Function

#End Region

#Region "Extract"
        Public Function ActorKeys() As ActorKeyCollection
            Dim result As New ActorKeyCollection

            ' Merges the ReferenceGeometry of each row that reports having one. Rows without it
            ' add nothing.
            For Each item In _rows.Values
                If item.HasReferenceGeometry Then
                    result.Merge(item.ReferenceGeometry)
                End If
            Next

            Return result
        End Function

        Public Function GetApplicableTables() As TableCollection
            Return New TableCollection(Me)
        End Function

        Public Function GetReferences() As ReferenceValueList
            Dim result As New ReferenceValueList

            ' Adds one Reference per stored row, in dictionary enumeration order.
            For Each entry In _rows.Values
                result.Add(entry.Reference)
            Next

            Return result
        End Function

#End Region

#Region "Clone"
        Public Function Clone() As RowCollection
            Return New RowCollection(Me)
        End Function
#End Region

#Region "Filter Tables"

        Public Function GetBucketsByTable() As Dictionary(Of Table, RowBucket)
            Dim result As New Dictionary(Of Table, RowBucket)
            Dim bucket As RowBucket = Nothing

            For Each item In Me
                ' A bucket is created the first time a table is seen and named after that table's
                ' Name. Later rows of the same table are added to the same bucket.
                If Not result.TryGetValue(item.Table, bucket) Then
                    bucket = New RowBucket(item.Table.Name)
                    result.Add(item.Table, bucket)
                End If

                bucket.Add(item)
            Next

            Return result
        End Function

#End Region

#Region "Equality Comparison"

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Nothing and objects of other types both return False.
            If Not TypeOf obj Is RowCollection Then Return False

            Return Equals(DirectCast(obj, RowCollection))
        End Function

        Public Overloads Function Equals(other As RowCollection) As Boolean Implements IEquatable(Of RowCollection).Equals
            ' With equal counts and unique keys, finding every key of this collection in other
            ' means the key sets are identical. The Row objects themselves are not compared.
            If other.Count <> Me.Count Then Return False

            Dim result As Boolean

            result = True

            For Each key In _rows.Keys
                If Not other._rows.ContainsKey(key) Then
                    result = False

                    Exit For
                End If
            Next

            Return result
        End Function

#End Region

#Region "IEnumerable"

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator

            ' Enumerates the stored rows directly, so adding or removing rows during a For Each
            ' over this collection makes the enumerator throw.
            Return _rows.Values.GetEnumerator

        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

            Return GetEnumerator()

        End Function

#End Region

    End Class

End Namespace
