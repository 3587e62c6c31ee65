' Wraps an integer actor identifier in a value type so it can be compared, hashed, sorted and
' checked for validity. Equality, hashing and ordering all reduce to the single stored integer.
Namespace Identification
    Public Structure ActorKey
        Implements IIdentificationKey
        Implements IComparable(Of ActorKey)
        Private ReadOnly _value As Integer

        Public Sub New(key As Integer)
            _value = key
        End Sub
        Public Sub New(id As String)
            ' CInt converts the text using current-culture rules and throws for text that is not
            ' numeric.
            _value = CInt(id)
        End Sub
        Public ReadOnly Property Value As Integer Implements IIdentificationKey.Value
            Get
                Return _value
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return _value.ToString
        End Function

        Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Zero, the value of a default uninitialised structure, counts as invalid, as do
                ' negative numbers.
                Return _value > 0
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' The stored integer itself is the hash, so equal keys hash equally.
            Return _value
        End Function

        Public Overloads Function Equals(obj As ActorKey) As Boolean
            Return Value = obj.Value
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If TypeOf (obj) Is ActorKey Then
                Dim oc As ActorKey = CType(obj, ActorKey)
                Return oc.Value = Value
            ElseIf TypeOf (obj) Is Integer Then
                ' A boxed Integer holding the same number also counts as equal, e.g. New
                ' ActorKey(7).Equals(7) is True.
                Return CInt(obj) = Value
            End If
            Return False
        End Function
        Public Shared Operator =(left As ActorKey, right As ActorKey) As Boolean
            'Value equal
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            End If
            Return left.Equals(right)
        End Operator
        Public Shared Operator <>(left As ActorKey, right As ActorKey) As Boolean
            ' Defined through the = operator, so the two operators always give opposite results.
            Return Not left = right
        End Operator

        Public Function CompareTo(other As ActorKey) As Integer Implements IComparable(Of ActorKey).CompareTo
            ' Sorting keys orders them by ascending integer, e.g. 3 before 10.
            Return _value.CompareTo(other._value)
        End Function
    End Structure

End Namespace
