' Stores triangles whose vertices carry normals in a list of chunk lists, filling one chunk up to
' a fixed size before starting the next, so no single backing list grows past that size. Add
' writes at the position held by _index1 (the chunk) and _index2 (the count filled in that chunk).
' The indexer and Count derive positions from the same pair and the chunk size. The enumerator
' walks indices from zero through the indexer and stops at the first empty slot, so items added
' during enumeration are also visited.
Imports System.Diagnostics
Imports Belritro.simplebim.Developer.Core.Geometry

Namespace ReferenceGeometry

    <DebuggerDisplay("V1={Vertex1}, V2={Vertex2}, V3={Vertex3}")>
    Public Structure Triangle3DWithNormals

        Public ReadOnly Property Vertex1 As Vertex3DWithNormal

        Public ReadOnly Property Vertex2 As Vertex3DWithNormal

        Public ReadOnly Property Vertex3 As Vertex3DWithNormal

        Public Sub New(vertex1 As Vertex3DWithNormal, vertex2 As Vertex3DWithNormal, vertex3 As Vertex3DWithNormal)
            Me.Vertex1 = vertex1
            Me.Vertex2 = vertex2
            Me.Vertex3 = vertex3
        End Sub

        ''' <summary>
        ''' Drops the normals and keeps only each vertex's position.
        ''' </summary>
        Friend Function ToTriangle3D() As Triangle3D
            Return New Triangle3D(Me.Vertex1.Vertex, Me.Vertex2.Vertex, Me.Vertex3.Vertex)
        End Function

    End Structure

    ''' <summary>
    ''' List of Triangles with Normals
    ''' </summary>
    Public Class Triangle3DWithNormalsCollection
        Implements IEnumerable(Of Triangle3DWithNormals)

        ''' <summary>
        ''' Chunks of triangles; every chunk before the one at _index1 is full.
        ''' </summary>
        Private ReadOnly _values As List(Of List(Of Triangle3DWithNormals))
        ''' <summary>
        ''' Index of the chunk currently being filled.
        ''' </summary>
        Private _index1 As Integer
        ''' <summary>
        ''' Number of items in the chunk at _index1; it equals _maxInnerSize when that chunk is
        ''' full.
        ''' </summary>
        Private _index2 As Integer
        Private _index3 As Integer
        ''' <summary>
        ''' Stays True until the first Add, so Count and the indexer report an empty collection
        ''' until then.
        ''' </summary>
        Private _uninitialized As Boolean
        Private ReadOnly _maxInnerSize As Integer
        Private Const MaxArraySize As Integer = 885

        Public Sub New()
            Me._index3 = 0
            Me._index1 = 0
            Me._index2 = 0
            Me._maxInnerSize = MaxArraySize
            Me._values = New List(Of List(Of Triangle3DWithNormals))
            Me._uninitialized = True
        End Sub

        ''' <summary>
        ''' Splits the expected capacity into d equal chunks, each smaller than MaxArraySize.
        ''' </summary>
        Public Sub New(capacity As Integer)

            Dim d As Integer = 1
            ' For capacity 2000: d=1 gives 2000 and d=2 gives 1000, both too large, while d=3
            ' gives 667, so chunks hold 667 items.
            Do While System.Math.Ceiling(capacity / d) >= MaxArraySize
                d += 1
            Loop
            ' A capacity of zero leaves d at 1, so the default chunk size is used.
            Me._maxInnerSize = If(capacity = 0, MaxArraySize, CInt(System.Math.Ceiling(capacity / d)))
            ' _index3 only serves as the initial capacity of the outer list.
            Me._index3 = d
            Me._index1 = 0
            Me._values = New List(Of List(Of Triangle3DWithNormals))(Me._index3)
            Me._index2 = 0
            Me._uninitialized = True
        End Sub

        ''' <summary>
        ''' Returns Nothing instead of throwing when the index is negative, nothing has been added,
        ''' or the index is past the last item.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Triangle3DWithNormals?
            Get
                If Me._uninitialized Or index < 0 Then
                    Return Nothing
                End If

                ' With a chunk size of 667, index 1000 maps to chunk 1, slot 333.
                Dim i1 = CInt(System.Math.Floor(index / Me._maxInnerSize))
                Dim i2 = index Mod Me._maxInnerSize
                If (i1 + 1 > Me._values.Count) Then
                    Return Nothing
                End If
                ' In the last chunk, only the first _index2 slots are filled.
                If (i1 + 1 = Me._values.Count AndAlso i2 + 1 > Me._index2) Then
                    Return Nothing
                End If

                Return Me._values(i1)(i2)
            End Get
        End Property


        Public ReadOnly Property Count As Integer
            Get
                If Me._uninitialized Then
                    Return 0
                End If

                ' After 668 adds with chunk size 667, this gives 1*667+1 = 668.
                Return Me._index1 * Me._maxInnerSize + Me._index2
            End Get
        End Property

        Public Sub Add(item As Triangle3DWithNormals)
            If Me._values.Count() = 0 Then
                Dim add2 As New List(Of Triangle3DWithNormals)(Me._maxInnerSize)
                Me._values.Add(add2)
            ElseIf Me._index2 = Me._maxInnerSize Then
                If Me._index1 + 2 > Me._values.Count() Then
                    Dim add2 As New List(Of Triangle3DWithNormals)(Me._maxInnerSize)
                    Me._values.Add(add2)
                End If
                Me._index1 += 1
                Me._index2 = 0
            End If

            Me._values(Me._index1).Add(item)
            Me._index2 += 1
            Me._uninitialized = False
        End Sub

        ''' <summary>
        ''' Trims only the chunk being filled, because earlier chunks are already full.
        ''' </summary>
        Public Sub TrimExcess()
            If Me._index1 < Me._values.Count Then
                Me._values(Me._index1).TrimExcess()
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Triangle3DWithNormals) Implements IEnumerable(Of Triangle3DWithNormals).GetEnumerator
            Return New Triangle3DWithNormalsEnumerator(Me)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function
    End Class

    ''' <summary>
    ''' Enumerates a list of Triangle3DWithNormals.
    ''' </summary>
    Public Class Triangle3DWithNormalsEnumerator
        Implements IEnumerator(Of Triangle3DWithNormals)

        Private _collection As Triangle3DWithNormalsCollection
        Private _index As Integer
        Private _current As Triangle3DWithNormals?
        Private _disposed As Boolean

        Friend Sub New(parent As Triangle3DWithNormalsCollection)
            Me._collection = parent
            Me._index = 0
        End Sub

#Region "IEnumerator(Of T) Interface"

        Public ReadOnly Property Current As Triangle3DWithNormals Implements IEnumerator(Of Triangle3DWithNormals).Current
            Get
                ' Throws if read before MoveNext has returned True, or after it has returned
                ' False, because _current then has no value.
                Return Me._current.Value
            End Get
        End Property

        Private ReadOnly Property IEnumeratorCurrent() As Object Implements IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Reads through the collection's indexer, which returns Nothing past the end; that
            ' ends the enumeration.
            Me._current = Me._collection(Me._index)
            Me._index += 1
            Return Me._current.HasValue
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me._index = 0
            Me._current = Nothing
        End Sub

        ''' <summary>
        ''' Releases the reference to the collection so the enumerator no longer keeps it reachable.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                    Me._collection = Nothing
                End If
            End If
            Me._disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
