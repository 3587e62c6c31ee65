Option Infer On
Option Strict On
Option Explicit On

Namespace Identification
    ''' <summary>
    '''   Represents the unique handle of a column.
    ''' </summary>
    Public Structure ColumnKey
        Implements IComparable(Of ColumnKey)

        ''' <summary>
        '''   The constant returned by datacube functions when an invalid column key is returned.
        ''' </summary>
        Public Const INVALID_KEY_VALUE As Integer = 0

        ''' <summary>
        '''   Contains the value of the key.
        ''' </summary>
        Private _key As Integer

        ''' <summary>
        '''   Initializes a new instance of the <see cref="ColumnKey" /> structure.
        ''' </summary>
        ''' <param name="key">
        '''   The value of the key to initialize this new instance with.
        ''' </param>
        Public Sub New(ByVal key As Integer)
            ' No range check is made, so INVALID_KEY_VALUE and negative values are stored as given
            ' and only flagged by IsValid.
            _key = key
        End Sub

        ''' <summary>
        '''   Gets the the key value.
        ''' </summary>
        Public ReadOnly Property Value() As Integer
            Get
                Return _key
            End Get
        End Property

        ''' <summary>
        '''   Gets a value indicating whether the value of this key is valid.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' The comparison is strictly greater, so INVALID_KEY_VALUE itself, negatives and a
                ' default-initialized key are all invalid.
                Return _key > INVALID_KEY_VALUE
            End Get
        End Property

        ''' <summary>
        '''   Returns the hash code of this instance.
        ''' </summary>
        ''' <returns>
        '''   The value of the key.
        ''' </returns>
        Public Overrides Function GetHashCode() As Integer
            ' The raw value as hash keeps dictionary lookups consistent with Equals, including the
            ' Integer comparison, as an Integer hashes to itself.
            Return _key
        End Function

        ''' <summary>
        ''' This typed overload is chosen for ColumnKey arguments and compares without boxing.
        ''' </summary>
        Public Overloads Function Equals(ByVal obj As ColumnKey) As Boolean
            Return (Value = obj.Value)
        End Function

        ''' <summary>
        '''   Compares this key with another object.
        ''' </summary>
        ''' <param name="obj">
        '''   The other key to compare with.
        ''' </param>
        ''' <returns>
        '''   True if both keys are equal, false if they are different.
        ''' </returns>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' A boxed Integer is compared by value, so key 12 equals 12. Only this direction
            ' holds: 12.Equals(key) is False.
            If TypeOf (obj) Is Integer Then
                Return (CType(obj, Integer) = Value)
            ElseIf obj IsNot Nothing Then
                If TypeOf (obj) Is ColumnKey Then
                    Dim y As ColumnKey = CType(obj, ColumnKey)
                    Return (y.Value = Value)
                End If
            End If
            ' Nothing and other types, including a ClassificationKey with the same value, give
            ' False.
            Return False
        End Function

        Public Overrides Function ToString() As String
            Return _key.ToString
        End Function

        Public Overloads Shared Operator =(left As ColumnKey, right As ColumnKey) As Boolean
            If CObj(left) IsNot Nothing Then
                Return left.Equals(right)
            Else
                Return CObj(right) Is Nothing
            End If
        End Operator

        Public Overloads Shared Operator <>(ByVal left As ColumnKey, ByVal right As ColumnKey) As Boolean
            Return Not (left = right)
        End Operator

        Public Function CompareTo(other As ColumnKey) As Integer Implements IComparable(Of ColumnKey).CompareTo
            ' Integer.CompareTo is used rather than subtraction, since 1 minus Integer.MinValue
            ' would overflow.
            Return _key.CompareTo(other._key)
        End Function
    End Structure
End Namespace
