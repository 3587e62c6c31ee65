Namespace Identification

    ''' <summary> Identity key for the <see cref="Table"></see> type. </summary>
    ''' <remarks></remarks>
    Public Structure TableKey
        Implements IComparable(Of TableKey)

#Region "Constructor"

        ''' <summary> Creates a new identity key. </summary>
        ''' <param name="key"> The integer value for identity discrimination. </param>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer)
            ' Any integer is accepted. Zero and negative values give a key whose IsValid is False,
            ' and so does the default structure value.
            Value = key
        End Sub

#End Region

#Region "Properties (Public)"

        ''' <summary> Unique identity object key. </summary>
        Public ReadOnly Property Value() As Integer

        ''' <summary> Indicates if this identity key is a valid one (the value is larger than zero). </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                ' Zero counts as invalid, so a default TableKey, whose Value is 0, is never valid.
                Return Value > 0
            End Get
        End Property

#End Region

#Region "Operators"

        ''' <summary> Compares two identity keys for equality. </summary>
        ''' <param name="left">     The left key. </param>
        ''' <param name="right">    The right key. </param>
        ''' <returns>   True, if both identity keys are the same, else false. </returns>
        ''' <remarks></remarks>
        Public Shared Operator =(left As TableKey, right As TableKey) As Boolean
            ' Equality depends only on Value. The typed Equals overload is chosen, so the
            ' comparison itself boxes nothing.
            If CObj(left) Is Nothing Then Return CObj(right) Is Nothing Else Return left.Equals(right)
        End Operator

        ''' <summary> Compares two identity keys for inequality. </summary>
        ''' <param name="left">     The left key. </param>
        ''' <param name="right">    The right key. </param>
        ''' <returns>   True, if both identity keys are not the same, else false. </returns>
        ''' <remarks></remarks>
        Public Shared Operator <>(left As TableKey, right As TableKey) As Boolean
            ' This is defined through = so the two operators can never disagree.
            Return Not left = right
        End Operator

#End Region

#Region "Methods (Public)"

        ''' <summary> Compares this identity key with another identity key for equality. </summary>
        ''' <param name="obj">  The second identity key. </param>
        ''' <returns>   True, if both identity keys are the same, else false. </returns>
        ''' <remarks></remarks>
        Public Overloads Function Equals(obj As TableKey) As Boolean
            Return Value = obj.Value
        End Function

        ''' <summary> Gets the hash code for the current object. </summary>
        ''' <returns>   The hash code. </returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer
            ' The hash is the value itself, so keys that are equal under Equals always hash alike.
            Return Value
        End Function

        ''' <summary> Compares this identity key with another object for equality. </summary>
        ''' <param name="obj">  The second object. </param>
        ''' <returns>   True, if both objects are the same, else false. </returns>
        ''' <remarks></remarks>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is TableKey Then
                Dim key = CType(obj, TableKey)
                Return key.Value = Value
            ElseIf TypeOf obj Is Integer Then
                ' A boxed Integer with the same value also counts as equal, so New
                ' TableKey(5).Equals(CObj(5)) is True.
                Return DirectCast(obj, Integer) = Value
            ElseIf obj Is Nothing Then
                Return False
            End If

            ' Any other object type compares as unequal.
            Return False
        End Function

        ''' <summary> Returns a string that represents the current object. </summary>
        ''' <returns>   A string that represents the current object. </returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Value.ToString()
        End Function

        ''' <summary> Compares the current object with another object of the same type. </summary>
        ''' <param name="other">    An object to compare with this object. </param>
        ''' <returns>
        ''' A value that indicates the relative order of the objects being compared. The return value has the following meanings:
        ''' 
        ''' Value Meaning Less than zero This object is less than the <see cref="other"></see> parameter. Zero This object is equal to
        ''' <see cref="other"></see>. Greater than zero This object is greater than <see cref="other"></see>.
        ''' </returns>
        ''' <remarks></remarks>
        Public Function CompareTo(other As TableKey) As Integer Implements IComparable(Of TableKey).CompareTo
            ' Keys are ordered by Value, ascending. Integer.CompareTo avoids the overflow that a
            ' subtraction would hit with extreme values.
            Return Value.CompareTo(other.Value)
        End Function

#End Region

    End Structure

End Namespace
