' Wraps an integer as a typed key for a prism side surface, so equality, hashing, ordering and
' text all come from that one integer. Two keys with the same integer are equal, hash alike and
' sort together, which lets the key serve in hashed and sorted collections.
Imports System.Runtime.CompilerServices

Namespace BoundedPrismModel

    Public Structure PrismSideSurfaceKey
        Implements IEquatable(Of PrismSideSurfaceKey)
        Implements IComparable(Of PrismSideSurfaceKey)
    
        Private _keyValue As Integer

        ''' <summary>
        ''' Friend, so keys are created only inside this assembly; a default structure value holds
        ''' 0.
        ''' </summary>
        Friend Sub New(ByVal value As Integer)
            _keyValue = value
        End Sub
        Public ReadOnly Property Value As Integer
            Get
                Return _keyValue
            End Get
        End Property

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Overrides Function ToString() As String
            Return _keyValue.ToString()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Overrides Function GetHashCode() As Integer
            ' The integer itself is the hash, so distinct keys never collide; key 7 hashes to 7.
            Return _keyValue
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Overloads Function Equals(ByVal obj As PrismSideSurfaceKey) As Boolean Implements IEquatable(Of PrismSideSurfaceKey).Equals
            Return Me.Value = obj.Value
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Operator =(ByVal left As PrismSideSurfaceKey, ByVal right As PrismSideSurfaceKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Operator <>(ByVal left As PrismSideSurfaceKey, ByVal right As PrismSideSurfaceKey) As Boolean
            ' Defined through =, so the two operators always give opposite answers.
            Return Not left = right
        End Operator

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function CompareTo(ByVal other As PrismSideSurfaceKey) As Integer Implements IComparable(Of PrismSideSurfaceKey).CompareTo
            ' Ascending by integer: key 3 compared with key 5 gives a negative result, so sorted
            ' keys run from the smallest value.
            Return Me.Value.CompareTo(other.Value)
        End Function

    End Structure

End Namespace
