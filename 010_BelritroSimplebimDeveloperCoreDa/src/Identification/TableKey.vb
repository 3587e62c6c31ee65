Namespace Identification

    ''' <summary>
    ''' Structure representing the identifier of a table in a DataCube schema.
    ''' </summary>
    Public Structure TableKey
        Implements IComparable(Of TableKey)

        ''' <summary>
        ''' Table Key private value, representing the unique identification number of the table.
        ''' </summary>
        Private _key As Integer

        ''' <summary>
        ''' Defines a new table key with a value.
        ''' </summary>
        Public Sub New(key As Integer)
            ' Any number is accepted, including 0 and negatives; callers check IsValid.
            _key = key
        End Sub

        'Methods for external calls of objects.

        ''' <summary>
        ''' Gets the unique identification value of the table.
        ''' </summary>
        Public ReadOnly Property Value() As Integer
            Get
                Return _key
            End Get
        End Property

        ''' <summary>
        ''' Validates if the identification is valid.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' Zero and negatives are invalid, so a default TableKey, whose number is 0, is
                ' never valid.
                Return _key > 0
            End Get
        End Property

        ''' <summary>
        ''' Compares two table keys.
        ''' </summary>
        ''' <remarks>
        ''' We do not use TableKey.Equals() in this function, because to use TableKey.Equals() requires call Equals with left object.
        ''' This cases a NullReferenceException if left is null.
        ''' Using this method, we can compare two TableKey with one of them being empty (defined explicitly) without exceptions.
        ''' </remarks>
        Public Shared Operator =(left As TableKey, right As TableKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                ' This resolves to the TableKey overload of Equals, so equality depends only on
                ' the number.
                Return left.Equals(right)
            End If
        End Operator

        ''' <summary>
        ''' Compares two table keys.
        ''' </summary>
        Public Shared Operator <>(left As TableKey, right As TableKey) As Boolean
            ' Defined through = so that = and <> can never disagree.
            Return Not (left = right)
        End Operator

        ''' <summary>
        ''' Comparison between two instances of table key's.
        ''' </summary>
        ''' <param name="obj">Other instance of TableKey to be comared with.</param>
        Public Overloads Function Equals(obj As TableKey) As Boolean
            Return Me.Value = obj.Value
        End Function

        ''' <summary>
        ''' Gets the hash code ot the TableKey. The hash code is the same as the table key value.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            ' Keys that compare equal always share a hash, and a key hashes the same as the equal
            ' Integer it matches in Equals(Object).
            Return _key
        End Function


        ''' <summary>
        ''' Compares the value of a Table Key with another object. 
        ''' </summary>
        ''' <param name="obj">Object to be compared with.</param>
        ''' <returns>True if the value is the same between the Table Key and the other object (only if the other object is a TableKey or an integer).</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            ElseIf TypeOf obj Is TableKey Then
                Dim t2 As TableKey = CType(obj, TableKey)
                Return t2.Value = Me.Value
            ElseIf TypeOf obj Is Integer Then
                ' Only a boxed Integer matches; a boxed Long or Short holding the same number
                ' returns False.
                Return CInt(obj) = Me.Value
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Converts the table key to string. The string value is the same as the Table Key value.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _key.ToString()
        End Function

        ''' <summary>
        ''' Comparison between two table keys.
        ''' </summary>
        ''' <param name="other">Other instance of TableKey to compare with.</param>
        ''' <remarks>
        ''' Returning Zero (0) means the Table Keys are equals.
        ''' Returning a negative value means other instance of Table Key i smaller than this instance.
        ''' Returnning a positive value means other instance of Table Key is greater than this instance.
        ''' </remarks>
        Public Function CompareTo(other As TableKey) As Integer Implements IComparable(Of TableKey).CompareTo
            ' Delegating to Integer.CompareTo avoids the overflow a subtraction of two keys could
            ' hit; New TableKey(3).CompareTo(New TableKey(7)) is negative, so sorting is ascending
            ' by number.
            Return _key.CompareTo(other._key)
        End Function

    End Structure

End Namespace
