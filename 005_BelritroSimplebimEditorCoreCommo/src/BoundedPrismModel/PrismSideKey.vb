' Wraps the integer that identifies a prism side as a value type. Equality, hashing and ordering
' all go by that integer alone, which lets the key serve in dictionaries and sorted lists.
Namespace BoundedPrismModel
    Public Structure PrismSideKey
        Implements IEquatable(Of PrismSideKey)
        Implements IComparable(Of PrismSideKey)

        Private _keyValue As Integer

        ''' <summary>
        ''' Friend, so code outside this assembly cannot make keys.
        ''' </summary>
        Friend Sub New(value As Integer)
            _keyValue = value
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return _keyValue
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _keyValue.ToString
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The value itself is the hash, so keys with different values never collide.
            Return _keyValue
        End Function

        Public Overloads Function Equals(obj As PrismSideKey) As Boolean Implements IEquatable(Of PrismSideKey).Equals
            Return Me.Value = obj.Value
        End Function

        Public Overloads Shared Operator =(left As PrismSideKey, right As PrismSideKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            End If
            Return left.Equals(right)
        End Operator

        Public Overloads Shared Operator <>(left As PrismSideKey, right As PrismSideKey) As Boolean
            Return Not left = right
        End Operator

        Public Function CompareTo(other As PrismSideKey) As Integer Implements IComparable(Of PrismSideKey).CompareTo
            ' Orders keys numerically: key 3 against key 5 gives a negative result.
            Return Value.CompareTo(other.Value)
        End Function

    End Structure

End Namespace
