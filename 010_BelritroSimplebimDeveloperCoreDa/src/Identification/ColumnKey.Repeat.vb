' Wraps an integer as a column key with value equality, hashing and ordering all based on that
' integer. A key counts as valid only when the integer is positive.
Namespace Identification

    Public Structure ColumnKey

        Implements IComparable(Of ColumnKey)

        ''' <summary>
        ''' A default ColumnKey structure holds 0 here, so it reports IsValid as False.
        ''' </summary>
        Private key As Integer

        Public Sub New(key As Integer)
            Me.key = key
        End Sub

        Public ReadOnly Property Value As Integer
            Get
                Return key
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                ' Zero and negative numbers are treated as invalid keys.
                Return Me.key > 0
            End Get
        End Property

#Disable Warning IDE0079 ' Do not delete now
#Disable Warning IDE1006 ' Do not delete now
        Public Overrides Function GetHashCode() As Integer
            ' The hash is the raw integer, which keeps it consistent with Equals comparing Value.
            Return key
        End Function

        Public Overloads Function Equals(ByVal obj As ColumnKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj IsNot Nothing AndAlso TypeOf obj Is ColumnKey Then
                Return DirectCast(obj, ColumnKey).Value = Me.Value
            ElseIf obj IsNot Nothing AndAlso TypeOf obj Is Integer Then
                Return CType(obj, Integer) = Me.Value
            Else
                Return False
            End If
        End Function
#Enable Warning IDE1006 ' Do not delete now
#Enable Warning IDE0079 ' Do not delete now

        Public Overrides Function ToString() As String
            Return Me.key.ToString
        End Function

        Public Shared Operator =(ByVal left As ColumnKey, ByVal right As ColumnKey) As Boolean
            ' Boxing a structure never gives Nothing, so the comparison goes through
            ' Equals(ColumnKey).
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Shared Operator <>(ByVal left As ColumnKey, ByVal right As ColumnKey) As Boolean
            Return Not left = right
        End Operator

        Public Function CompareTo(ByVal other As ColumnKey) As Integer _
        Implements IComparable(Of ColumnKey).CompareTo

            ' Keys are ordered by their raw integer, so 3 sorts before 10 and negatives come
            ' first.
            Return Me.key.CompareTo(other.key)

        End Function

    End Structure

End Namespace
