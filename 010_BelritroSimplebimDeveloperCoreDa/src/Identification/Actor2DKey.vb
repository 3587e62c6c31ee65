Namespace Identification

	''' <summary>
	''' Implements a <see cref="IIdentificationKey"/> with a simple <paramref name="Integer"/> Value
	''' </summary>
	Public Structure Actor2DKey
		Implements IIdentificationKey, IComparable(Of Actor2DKey)

		''' <summary>
		''' Returns the actor id, which is the Actor number (i4_KNOTENNR in RDS tables)
		''' </summary>
		Private m_Id As Integer


		''' ------------------------------------------------------------------------------------------------
		''' <summary>
		''' Initializes a new instance of the <see cref="Actor2DKey"/> structure.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		Public Sub New(key As Integer)
			' The number is stored without a range check, so 0 or a negative number gives a key
			' whose IsValid is false.
			m_Id = key
		End Sub

		''' ------------------------------------------------------------------------------------------------
		''' <summary>
		''' Initializes a new instance of the <see cref="Actor2DKey"/> structure.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		Public Sub New(id As String)
			' A failed parse leaves the key at -1, which IsValid reports as invalid, so text input
			' is never rejected with an exception.
			If Not Helper.TryGetKeyValue(id, Me.m_Id) Then Me.m_Id = -1
		End Sub

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc />
		''' <summary>
		''' Returns the actor number of this concept.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		Public ReadOnly Property Value As Integer Implements IIdentificationKey.Value
			Get
				Return m_Id
			End Get
		End Property

		''' ------------------------------------------------------------------------------------------------
		''' <summary>
		''' Creates a string representation of the <see cref="IIdentificationKey"/>
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		''' <returns>A string</returns>
		Public Overrides Function ToString() As String
			Return Helper.GetKeyValueAsString(Me)
		End Function

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc />
		''' <summary>
		''' Returns true if the ID is positive
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
			Get
				' Zero and all negative numbers are invalid, including the -1 set by a failed
				' parse.
				Return m_Id > 0
			End Get
		End Property

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc />
		''' <summary>
		''' Returns a hash code for this instance.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
			' The hash is the actor number itself, so key 42 hashes to 42 and any two objects this
			' Equals accepts share a hash code.
			Return m_Id
		End Function

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc />
		''' <summary>
		''' Indicates whether the current object is equal to another object of the same type.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		''' <returns>
		''' True if the current object is equal to the <paramref name="obj" /> parameter; otherwise, false.
		''' </returns>
		''' <param name="obj">An object to compare with this object.</param>
		Public Overloads Function Equals(obj As Actor2DKey) As Boolean
			' Keys are equal exactly when CompareTo returns 0 for them.
			Return Value = obj.Value
		End Function

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc cref="object.Equals(object)" />
		''' ------------------------------------------------------------------------------------------------
		Public Overrides Function Equals(obj As Object) As Boolean
			If obj Is Nothing Then Return False
			' Besides another Actor2DKey, a boxed Integer equal to Value also counts as equal, so
			' a key built from 42 equals the object 42.
			Return If(TypeOf obj Is Actor2DKey, CType(obj, Actor2DKey).Value = Me.Value, If(TypeOf obj Is Integer, CInt(obj) = Me.Value, False))
		End Function

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc />
		''' <summary>
		''' Implements the operator ==.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		''' <returns>The result of the operator.</returns>
		''' <param name="left">The first operand of type Actor2DKey.</param>
		''' <param name="right">The second operand of type Actor2DKey.</param>
		Public Shared Operator =(left As Actor2DKey, right As Actor2DKey) As Boolean
			Return If(CObj(left) Is Nothing, CObj(right) Is Nothing, left.Equals(right))
		End Operator

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc />
		''' <summary>
		''' Implements the operator !=.
		''' </summary>
		''' ------------------------------------------------------------------------------------------------
		''' <returns>The result of the operator.</returns>
		''' <param name="left">The first operand of type Actor2DKey.</param>
		''' <param name="right">The second operand of type Actor2DKey.</param>
		Public Shared Operator <>(left As Actor2DKey, right As Actor2DKey) As Boolean
			' Defined through = so the two operators always give opposite results.
			Return Not (left = right)
		End Operator

		''' ------------------------------------------------------------------------------------------------
		''' <inheritdoc cref="IComparable(Of T).CompareTo" />
		''' ------------------------------------------------------------------------------------------------
		Public Function CompareTo(other As Actor2DKey) As Integer Implements IComparable(Of Actor2DKey).CompareTo
			' Keys sort ascending by actor number, so an invalid -1 key sorts before every valid
			' key. Integer.CompareTo cannot overflow the way subtracting the two numbers could.
			Return m_Id.CompareTo(other.m_Id)
		End Function
	End Structure

End Namespace
