' Abstract base for a set of integers tagged with a pair of keys, FirstKey and SecondKey, which
' are fixed at construction. Subclasses own the storage and supply adding, removing, membership
' tests, counting, closing, deflating and copying into a ReferenceValueList. The base turns the
' subclass enumerator into IEnumerable(Of Integer), so any set can be used in For Each loops and
' LINQ queries.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Global.RowReferenceSets

    Friend MustInherit Class RowReferenceSetBase
        Implements IEnumerable(Of Integer)

        Private mFirstKey As Integer
        Private mSecondKey As Integer

        Friend MustOverride Sub Add(value As Integer)

        Friend MustOverride Function Remove(first As Integer, second As Integer) As Boolean

        Friend MustOverride Sub Close()

        Friend MustOverride Function Contains(first As Integer, second As Integer) As Boolean

        Friend MustOverride ReadOnly Property Count As Integer

        Friend MustOverride Sub AppendToRowReferenceList(list As ReferenceValueList)

        Friend MustOverride Sub Deflate()

        Friend MustOverride Function GetEnumeratorInternal() As IEnumerator(Of Integer)

        Friend Sub New(firstKey As Integer, secondKey As Integer)
            Me.mFirstKey = firstKey
            Me.mSecondKey = secondKey
        End Sub

        Friend ReadOnly Property FirstKey As Integer
            Get
                Return Me.mFirstKey
            End Get
        End Property

        Friend ReadOnly Property SecondKey As Integer
            Get
                Return Me.mSecondKey
            End Get
        End Property

        ''' <summary>
        ''' Equality depends only on the two keys, never on the stored integers, and instances of
        ''' different subclasses can be equal. For example, two sets keyed (3, 7) compare equal even
        ''' if one holds values and the other is empty.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If Not TypeOf obj Is RowReferenceSetBase Then
                Return False
            End If
            Dim other As RowReferenceSetBase = DirectCast(obj, RowReferenceSetBase)
            If Me.FirstKey <> other.FirstKey Then
                Return False
            End If
            If Me.SecondKey = other.SecondKey Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Enumeration is delegated entirely to the subclass through GetEnumeratorInternal.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
            Return GetEnumeratorInternal()
        End Function

        ''' <summary>
        ''' The non-generic enumerator forwards to the generic one, so both walk the same subclass
        ''' sequence.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
