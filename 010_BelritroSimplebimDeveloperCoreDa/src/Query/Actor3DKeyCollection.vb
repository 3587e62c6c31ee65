' Keeps a set of actor keys by storing only each key's integer Value in a HashSet, so duplicates
' collapse and lookups are hashed; keys handed out are rebuilt from those integers. Merge,
' Intersect and Clone build on the default Contains property, Add, Remove and enumeration through
' Actor3DKeyCollectionEnumerator over the same set. Dispose drops the set, so it has to be the
' last call on an instance. DragSolver is a separate holder of one table classification filter.
Imports System.Threading
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
    ''' <summary> Actor collection class. </summary>
    Public NotInheritable Class Actor3DKeyCollection
        Implements IEnumerable(Of Actor3DKey)
        Implements IDisposable

        ''' <summary>
        ''' Holds Actor3DKey.Value integers, not the keys, so two keys with the same Value count as
        ''' one entry.
        ''' </summary>
        Private _values As HashSet(Of Integer)
        Private _disposed As Boolean

        Public Sub New()
            _values = New HashSet(Of Integer)
        End Sub

        Public Sub New(capacity As Integer)
            _values = New HashSet(Of Integer)
        End Sub

        Public Sub New(ByVal seed As IEnumerable(Of Actor3DKey))
            _values = New HashSet(Of Integer)
            For Each actorKey In seed
                Add(actorKey)
            Next
        End Sub

        Public Sub Add(ByVal item As Actor3DKey)
            _values.Add(item.Value)
        End Sub

        Public Function Remove(ByVal item As Actor3DKey) As Boolean
            Return _values.Remove(item.Value)
        End Function

        ''' <summary>
        ''' As the Default property, it lets other members test membership with Me(item) or
        ''' other(item).
        ''' </summary>
        Default Public Overloads ReadOnly Property Contains(ByVal item As Actor3DKey) As Boolean
            Get
                Return _values.Contains(item.Value)
            End Get
        End Property

        Public Sub Clear()
            _values.Clear()
        End Sub

        ''' <summary> Gets the number of elements contained in the collection. </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _values.Count
            End Get
        End Property

        ''' <summary>
        '''     Gets First value from the collection. If there is no first return default
        '''     value.
        ''' </summary>
        Public ReadOnly Property First As Actor3DKey
            Get
                ' HashSet has no defined order, so this is whichever value enumeration yields
                ' first, not necessarily the first one added.
                Dim value As Actor3DKey
                If _values.Count <> 0 Then
                    value = New Actor3DKey(_values.First)
                Else
                    ' An empty collection gives Nothing instead of throwing.
                    value = Nothing
                End If

                Return value
            End Get
        End Property

        Public Function KeyValues() As List(Of Integer)
            ' Returns a separate list, so changing it does not change the collection.
            Return New List(Of Integer)(_values)
        End Function

        Public Sub Merge(ByVal other As Actor3DKeyCollection)
            For Each item In other
                If Not Me(item) Then
                    Add(item)
                End If
            Next
        End Sub

        Public Sub Merge(ByVal other As DataModel.RowReferenceGeometry3D)
            ' Takes every actor key referenced by the geometry row, skipping values already
            ' present.
            For Each item In other.ActorKeys
                If Not Me(item) Then
                    Add(item)
                End If
            Next
        End Sub

        Public Sub Intersect(ByVal other As Actor3DKeyCollection)
            ' Removals are gathered first and applied after the loop, so the set behind the
            ' enumerator is not changed while it is walked. Example: {1,2,3} intersected with
            ' {2,3,4} collects [1] and leaves {2,3}.
            Dim deletes As New List(Of Actor3DKey)
            For Each item In Me
                If Not other(item) Then
                    deletes.Add(item)
                End If
            Next

            For Each item In deletes
                Remove(item)
            Next
        End Sub

        ''' <summary> Creates a deep copy of this collection.</summary>
        ''' <returns> Returns new clone collection.</returns>
        Public Function Clone() As Actor3DKeyCollection
            ' The copy gets its own HashSet, so later changes to either collection leave the other
            ' untouched.
            Dim copy As New Actor3DKeyCollection(Me.Count)

            For Each item In Me
                copy.Add(item)
            Next

            Return copy
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Actor3DKey) Implements IEnumerable(Of Actor3DKey).GetEnumerator
            ' The enumerator is handed the live set, not a copy.
            Return New Actor3DKeyCollectionEnumerator(_values)
        End Function

        Public Shadows Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Protected Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call does nothing, but after the first one _values is Nothing, so
            ' any member that uses the set throws NullReferenceException.
            If Not _disposed = True Then
                If disposing Then
                    ' Note that this is non-thread safe.
                    _values = Nothing
                End If
            End If

            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' This object will be cleaned up by the Dispose method.
            ' Therefore, you should call GC.SupressFinalize to
            ' take this object off the finalization queue
            ' and prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Only stores the table classification filter passed to the constructor, which can be replaced
    ''' later through TableFilter.
    ''' </summary>
    Public NotInheritable Class DragSolver
        Public Sub New(ByVal tableFilter As TableClassificationQueryItem)
            Me.TableFilter = tableFilter
        End Sub

        Public Property TableFilter As TableClassificationQueryItem

    End Class
End Namespace
