' An unordered group of BaseKey records that compares like a multiset. It keeps a running XOR of
' the members' hashes, so the order of adding does not change GetHashCode. Equals pairs each
' member with a distinct equal member of the other collection. The collection's size decides
' whether members are compared in full or by key only. A flag records whether any SampleRecord was
' ever added.
Imports ItemRecordTable
Imports ItemDataTable

Namespace ItemKeyTable

        Friend Class RecordCollection
            Private _shapes As List(Of BaseKey)

            ''' <summary>
            ''' The XOR starts at 0, so two members that both hash to 5 cancel out: 5 Xor 5 gives 0,
            ''' the same hash as an empty collection.
            ''' </summary>
            Private _hash As Integer
            Private _containsSampleRecord As Boolean

            Friend Sub New()
                _shapes = New List(Of BaseKey)()
                _containsSampleRecord = False
            End Sub
            ''' <summary>
            ''' Stores the given list itself rather than a copy, and builds the flag and hash from
            ''' its current contents.
            ''' </summary>
            Friend Sub New(shapes As List(Of BaseKey))
                _shapes = shapes
                For Each grp As BaseKey In _shapes
                    If TypeOf grp Is SampleRecord Then _containsSampleRecord = True
                    _hash = _hash Xor grp.GetHashCode
                Next
            End Sub

            Friend Sub Add(shape As BaseKey)
                If TypeOf shape Is SampleRecord Then _containsSampleRecord = True
                _shapes.Add(shape)
                _hash = _hash Xor shape.GetHashCode()
            End Sub

            Friend Function HasItems() As Boolean
                If _shapes.Count > 0 Then Return True
                Return False
            End Function

            Public Overrides Function GetHashCode() As Int32
                Return _hash
            End Function
            Public Overrides Function Equals(obj As Object) As Boolean


                Dim found = False

                If obj Is Nothing Then Return False
                If Not TypeOf obj Is RecordCollection Then Return False

                Dim x2 As RecordCollection = CType(obj, RecordCollection)

                If Me._shapes.Count <> x2._shapes.Count Then Return False
                ' found is passed on as compareAll. With one member on each side only the keys are
                ' compared, so two single SampleRecords with key 3 but different Alpha values are
                ' equal, while members of collections with two or more items are compared in full.
                If Me._shapes.Count > 1 Then found = True
                ' The comparison works on a copy of the other list, so removing the paired items
                ' leaves that collection unchanged.
                Dim remaining As New List(Of BaseKey)(x2._shapes)
            For Each shape As BaseKey In Me._shapes
                    Dim found2 = False
                    For i As Integer = 0 To remaining.Count - 1
                        Dim shape2 = remaining(i)
                        ' Each member needs some equal member in the other collection. Matches are
                        ' paired off, so one item can satisfy only one member.
                        If shape.EqualsCore(shape2, found) Then
                            found2 = True
                            remaining.RemoveAt(i)
                            Exit For
                        End If
                    Next

                If found2 = False Then Return False

                Next

            Return True

            End Function


        End Class


End Namespace
