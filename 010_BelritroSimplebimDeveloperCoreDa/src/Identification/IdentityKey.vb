Namespace Identification

    ''' <summary>
    ''' Returns the Key integer for an idecntifyable object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure IdentityKey
        Implements IIdentificationKey
        Implements IComparable(Of IdentityKey)

        ''' <summary>
        ''' Creates a new Identity Key object.
        ''' </summary>
        ''' <param name="key">Integer value to use as the key. It does not check if this is a valid key (Greater than zero)</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer)
            ' No check is made here, so zero and negative keys can be created; callers test
            ' IsValid when it matters.
            Me.m_value = key
        End Sub

        ''' <summary>
        ''' Retrieves the identity value for this object.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Value() As Integer Implements IIdentificationKey.Value
            Get
                Return Me.m_value
            End Get
        End Property

        ''' <summary>
        ''' A default IdentityKey holds 0 and so reports itself as not valid.
        ''' </summary>
        Private m_value As Integer

        ''' <summary>
        ''' Defines weither this is a valid identity key.
        ''' </summary>
        ''' <value>True if this is a valid Identitu (greater than zero)</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsValid() As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Zero and all negatives are invalid, so New IdentityKey(0).IsValid and New
                ' IdentityKey(-5).IsValid are both False.
                Return (Me.m_value > 0)
            End Get
        End Property

        ''' <summary>
        ''' Returns the Hash Code for the Key value
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' The hash is the value itself, so equal keys always hash alike; key 42 hashes to 42.
            Return Me.m_value
        End Function

        ''' <summary>
        ''' Determines the equality:
        '''      1: compare with an IdentityKey object.
        '''      2: complre with an integer.
        ''' </summary>
        ''' <param name="obj">An IdentityKey struct or an integer</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj IsNot Nothing Then
                If TypeOf (obj) Is IdentityKey Then
                    Dim other As IdentityKey = DirectCast(obj, IdentityKey)
                    Return (other.Value = Me.Value)
                ElseIf TypeOf (obj) Is Integer Then
                    ' Only a boxed Integer matches, so New IdentityKey(7).Equals(7) is True but
                    ' Equals(7L) is False.
                    Return (CType(obj, Integer) = Me.Value)
                End If
            End If

            ' Nothing and any other type are never equal to a key.
            Return False

        End Function

#Region "IComparable"

        ''' <summary>
        ''' Overrides the == operator.
        ''' </summary>
        ''' <param name="left">The left object</param>
        ''' <param name="right">The right object</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Operator =(ByVal left As IdentityKey, ByVal right As IdentityKey) As Boolean
            If CObj(left) IsNot Nothing Then
                Return left.Equals(right)
            Else
                Return CObj(right) Is Nothing
            End If
        End Operator

        ''' <summary>
        ''' Overrides the != operator wich is the negation of the == operator.
        ''' </summary>
        ''' <param name="left">The left object</param>
        ''' <param name="right">The right object</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Operator <>(ByVal left As IdentityKey, ByVal right As IdentityKey) As Boolean
            ' Defined through = so the two operators can never disagree.
            Return Not (left = right)
        End Operator

#End Region

        ''' <summary>
        ''' Determines the equality with another IdentityKey.
        ''' </summary>
        ''' <param name="obj">The object to be compared with</param>
        ''' <returns>True if the values are the same</returns>
        ''' <remarks></remarks>
        Public Overloads Function Equals(ByVal obj As IdentityKey) As Boolean
            ' This typed overload avoids boxing and gives the same result as Equals(Object) for a
            ' key.
            Return Me.Value = obj.Value
        End Function

        Public Overrides Function ToString() As String
            ' Gives only the number, e.g. "42".
            Return Me.m_value.ToString
        End Function

        Public Function CompareTo(ByVal other As IdentityKey) As Integer Implements IComparable(Of IdentityKey).CompareTo
            ' Int32.CompareTo avoids the overflow that subtracting keys of opposite sign could
            ' cause; invalid keys sort before valid ones.
            Return Me.m_value.CompareTo(other.m_value)
        End Function
    End Structure

End Namespace
