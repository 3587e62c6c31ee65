Option Infer On
Option Strict On
Option Explicit On

Namespace Identification
    ''' <summary>
    '''   Represents the unique handle of a classification.
    ''' </summary>
    Public Structure ClassificationKey
        Implements IComparable(Of ClassificationKey)

        ''' <summary>
        '''   Contains the value of the key.
        ''' </summary>
        Private _key As Integer

        ''' <summary>
        '''   Initializes a new instance of the <see cref="ClassificationKey" /> structure.
        ''' </summary>
        ''' <param name="key">
        '''   The value of the key to initialize this new instance with.
        ''' </param>
        Public Sub New(ByVal key As Integer)
            ' No range check is made, so zero and negative values are stored as given and only
            ' reported through IsValid.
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
                ' Zero and negatives are invalid, so a default-initialized key, whose value is 0,
                ' is never valid.
                Return _key > 0
            End Get
        End Property

        ''' <summary>
        '''   Returns the hash code of this instance.
        ''' </summary>
        ''' <returns>
        '''   The value of the key.
        ''' </returns>
        Public Overrides Function GetHashCode() As Integer
            ' Returning the raw value keeps hashes consistent with Equals, including the Integer
            ' comparison, because an Integer hashes to its own value.
            Return _key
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
            ' A boxed Integer is compared by value, so a key of 7 equals the number 7. Only this
            ' direction holds: 7.Equals(key) is False.
            If TypeOf (obj) Is Integer Then
                Return (CType(obj, Integer) = Value)
            ElseIf obj IsNot Nothing Then
                If TypeOf (obj) Is ClassificationKey Then
                    Dim y As ClassificationKey = CType(obj, ClassificationKey)
                    Return (y.Value = Value)
                End If
            End If
            ' Nothing and any other type, including a ColumnKey with the same value, give False.
            Return False
        End Function

        Public Overloads Shared Operator =(ByVal left As ClassificationKey, ByVal right As ClassificationKey) As Boolean
            If CObj(left) IsNot Nothing Then
                ' Equality is by Value alone.
                Return left.Equals(right)
            Else
                Return CObj(right) Is Nothing
            End If
        End Operator

        Public Overloads Shared Operator <>(ByVal left As ClassificationKey, ByVal right As ClassificationKey) As Boolean
            Return Not (left = right)
        End Operator

        Public Overloads Function Equals(ByVal obj As ClassificationKey) As Boolean
            Return (Value = obj.Value)
        End Function

        Public Overrides Function ToString() As String
            Return _key.ToString
        End Function

        Public Function CompareTo(other As ClassificationKey) As Integer Implements IComparable(Of ClassificationKey).CompareTo
            ' Integer.CompareTo is used instead of subtracting keys, which would overflow for
            ' cases like 1 minus Integer.MinValue.
            Return _key.CompareTo(other._key)
        End Function
    End Structure
End Namespace
