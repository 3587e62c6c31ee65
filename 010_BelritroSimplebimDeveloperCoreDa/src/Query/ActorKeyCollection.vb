Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query

    Public NotInheritable Class ActorKeyCollection
        Implements IEnumerable(Of ActorKey), IDisposable

        ''' <summary>
        ''' Keys are stored by their integer Value, so ActorKeys with equal Value count as one item,
        ''' and adding one twice keeps a single entry.
        ''' </summary>
        Private actorKeys As HashSet(Of Integer)
        Private disposedValue As Boolean

        ''' <summary>
        ''' Creates an empty collection
        ''' </summary>
        Public Sub New()
            actorKeys = New HashSet(Of Integer)
        End Sub

        ''' <summary>
        ''' Creates an empty collection with capacity
        ''' </summary>
        Public Sub New(capacity As Integer)
            actorKeys = New HashSet(Of Integer)
        End Sub

        ''' <summary>
        ''' Creates a new collection, sees data from enumeration
        ''' </summary>
        ''' <param name="seed">ActorKeys from referece geometry.</param>
        Public Sub New(seed As IEnumerable(Of ActorKey))
            actorKeys = New HashSet(Of Integer)
            For Each ak As ActorKey In seed
                Me.Add(ak)
            Next
        End Sub

        ''' <summary>
        ''' Adds new ActorKey to collection
        ''' </summary>
        ''' <param name="item">Actor key</param>
        Public Sub Add(item As ActorKey)
            actorKeys.Add(item.Value)
        End Sub

        ''' <summary>
        ''' Removes ActorKey from collection
        ''' </summary>
        ''' <param name="item">Actor key</param>
        Public Function Remove(item As ActorKey) As Boolean
            Return actorKeys.Remove(item.Value)
        End Function

        ''' <summary>
        ''' Checks that collection contains the supplied item
        ''' </summary>
        ''' <param name="item">ActorKey</param>
        Default Public ReadOnly Property Contains(item As ActorKey) As Boolean
            Get
                Return actorKeys.Contains(item.Value)
            End Get
        End Property

        ''' <summary>
        ''' Removes all items from the collection
        ''' </summary>
        Public Sub Clear()
            actorKeys.Clear()
        End Sub

        ''' <summary>
        ''' Count of items in self
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return actorKeys.Count
            End Get
        End Property

        ''' <summary>
        ''' Gets the first item from the collection
        ''' <remarks>
        ''' in massive bim projects the collectiom may not fit into the
        ''' ram, but as-is it enough
        ''' </remarks>
        ''' </summary>
        Public ReadOnly Property First() As ActorKey
            Get
                ' Enumerable.First throws when the collection is empty, and because hash set order
                ' is not defined, the key returned is arbitrary.
                Return New ActorKey(actorKeys.First)
            End Get
        End Property

        ''' <summary>
        ''' Union in place: keys already present stay as they are, and other is left unchanged.
        ''' </summary>
        Public Sub Merge(other As ActorKeyCollection)
            For Each aKey As ActorKey In other
                If Not Me.Contains(aKey) Then
                    Me.Add(aKey)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Merges all referece geometry
        ''' </summary>
        ''' <param name="other">Other geometry instance</param>
        Public Sub Merge(other As RowReferenceGeometry)
            For Each aKey As ActorKey In other.ActorKeys
                If Not Me.Contains(aKey) Then
                    Me.Add(aKey)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Keeps only the keys also found in other; other is not modified.
        ''' </summary>
        Public Sub Intersect(other As ActorKeyCollection)
            Dim toRemoves As New List(Of ActorKey)
            ' Keys to drop are gathered first and removed only after enumeration ends, so the set
            ' is not changed while it is being walked.
            For Each aname As ActorKey In Me
                If Not other.Contains(aname) Then
                    toRemoves.Add(aname)
                End If
            Next
            For Each aKey As ActorKey In toRemoves
                Me.Remove(aKey)
            Next
        End Sub

        ''' <summary>
        ''' Colne of the self
        ''' </summary>
        ''' <returns>Cloned ActorKeyCollection</returns>
        Public Function Clone() As ActorKeyCollection
            ' The copy owns its own set, so adding to or removing from it leaves this collection
            ' untouched.
            Dim result As New ActorKeyCollection(Me.Count)
            For Each aKey As ActorKey In Me
                result.Add(aKey)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Enumerates actorkey collection
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ActorKey) Implements IEnumerable(Of ActorKey).GetEnumerator
            Return New ActorKeyCollectionEnumerator(actorKeys)
        End Function

        ''' <summary>
        ''' Enumerates actorkey collection
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

        ' IDisposable
        Protected Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Once the set is released, any member that uses it fails, so the collection
                    ' must not be used after Dispose.
                    actorKeys = Nothing
                End If
            End If
            ' Set on every call, so a repeated Dispose does nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
