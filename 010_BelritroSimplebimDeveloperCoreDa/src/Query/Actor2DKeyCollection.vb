' Keeps a set of actor keys by storing only their integer values in a HashSet, so duplicates are
' ignored and order is not guaranteed. Add, Remove and the default Contains property convert each
' key to its integer value. The enumerator class turns the stored integers back into new
' Actor2DKey instances. Merge and Intersect change the set in place on top of those members. After
' Dispose the set reference is cleared, so any later member call fails with a null reference.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public NotInheritable Class Actor2DKeyCollection
    Implements IEnumerable(Of Actor2DKey), IDisposable

    Private KEYS As HashSet(Of Integer)
    Private _disposed As Boolean

    Public Sub New()
        KEYS = New HashSet(Of Integer)
    End Sub
    Public Sub New(capacity As Integer)
        KEYS = New HashSet(Of Integer)
    End Sub
    Public Sub New(seed As IEnumerable(Of Actor2DKey))
        KEYS = New HashSet(Of Integer)
        For Each actorKey In seed
            Me.Add(actorKey)
        Next
    End Sub

    Public Sub Add(item As Actor2DKey)
        KEYS.Add(item.Value)
    End Sub
    Public Function Remove(item As Actor2DKey) As Boolean
        Return KEYS.Remove(item.Value)
    End Function
    ''' <summary>
    ''' As the default property, it lets callers write coll(key) to test membership by the key's
    ''' integer value, as Merge and Intersect do.
    ''' </summary>
    Public Default ReadOnly Property Contains(item As Actor2DKey) As Boolean
        Get
            Return KEYS.Contains(item.Value)
        End Get
    End Property

    Public Sub Clear()
        KEYS.Clear()
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return KEYS.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns whatever value the HashSet enumerates first, which need not be the first one added.
    ''' A nonzero Count converts to True, and an empty set yields Nothing.
    ''' </summary>
    Public ReadOnly Property First As Actor2DKey
        Get
            If KEYS.Count Then
                Return New Actor2DKey(KEYS.First)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns a new list copy, so changing the list does not affect this collection.
    ''' </summary>
    Public Function KeyValues() As List(Of Integer)
        Return New List(Of Integer)(KEYS)
    End Function

    ''' <summary>
    ''' Builds the union in place, skipping keys already present: {1,2} merged with {2,3} gives
    ''' {1,2,3}.
    ''' </summary>
    Public Sub Merge(other As Actor2DKeyCollection)
        For Each item As Actor2DKey In other
            If Not Me(item) Then Me.Add(item)
        Next
    End Sub
    ''' <summary>
    ''' Adds each actor key that the geometry row references, skipping keys already held.
    ''' </summary>
    Public Sub Merge(other As RowReferenceGeometry2D)
        For Each item As Actor2DKey In other.ActorKeys
            If Not Me(item) Then Me.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Removals are gathered first and applied after the loop, because changing a HashSet while
    ''' enumerating it throws InvalidOperationException.
    ''' </summary>
    Public Sub Intersect(other As Actor2DKeyCollection)
        Dim itemToRemove As New List(Of Actor2DKey)
        For Each item As Actor2DKey In Me
            If Not other(item) Then
                itemToRemove.Add(item)
            End If
        Next
        For Each item As Actor2DKey In itemToRemove
            Me.Remove(item)
        Next
    End Sub
    ''' <summary>
    ''' The copy owns its own set, so later changes to either collection leave the other unchanged.
    ''' </summary>
    Public Function Clone() As Actor2DKeyCollection
        Dim result As New Actor2DKeyCollection(Me.Count)
        For Each item As Actor2DKey In Me
            result.Add(item)
        Next
        Return result
    End Function

    Public Function GetEnumerator() As IEnumerator(Of Actor2DKey) Implements IEnumerable(Of Actor2DKey).GetEnumerator
        Return New Actor2DKeyCollectionEnumerator(Me.KEYS)
    End Function
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me.KEYS = Nothing
            End If
            Me._disposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

''' <summary>
''' Wraps the HashSet's integer enumerator and builds a new Actor2DKey on each Current read. It
''' stops working if the source set changes during enumeration.
''' </summary>
Public Class Actor2DKeyCollectionEnumerator
    Implements System.Collections.Generic.IEnumerator(Of Actor2DKey)

    Private Enumerator As IEnumerator(Of Integer)
    Private _disposedValue As Boolean

    Friend Sub New(dict As HashSet(Of Integer))
        Enumerator = dict.GetEnumerator
    End Sub

    Public ReadOnly Property Current As Actor2DKey Implements IEnumerator(Of Actor2DKey).Current
        Get
            Return New Actor2DKey(Enumerator.Current)
        End Get
    End Property

    Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return Enumerator.MoveNext
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Enumerator.Reset()
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Only drops the inner enumerator reference, so later MoveNext or Current calls fail.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                Enumerator = Nothing
            End If
            Me._disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
