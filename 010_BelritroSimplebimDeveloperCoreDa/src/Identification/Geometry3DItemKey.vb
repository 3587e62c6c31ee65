Namespace Identification
	''' <summary>
	''' Represents an identification key for a single geometry item in a Geometry3D container.
	''' </summary>
	Public Structure Geometry3DItemKey
		Implements IIdentificationKey

#Region "Fields"

		Private myKey As Integer

#End Region

#Region "Constructors"

		Public Sub New(ByVal key As Integer)
			myKey = key
		End Sub

#End Region

#Region "Properties"

		Public ReadOnly Property Value() As Integer Implements IIdentificationKey.Value
			Get
				Return myKey
			End Get
		End Property

		Public ReadOnly Property IsValid() As Boolean Implements IIdentificationKey.IsValid
			Get
				' Only positive keys are valid. Zero, which a default-constructed key holds, and
				' negative keys are not.
				Return myKey > 0
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Gets the hash code of the item. The same like the Value
		''' </summary>
		''' <returns>The hashcode of the object</returns>
		Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
			' Returning the key keeps the hash consistent with Equals, because equal keys give
			' equal hashes.
			Return myKey
		End Function

		''' <summary>
		''' Returns if two objects are equal.
		''' </summary>
		''' <param name="obj">The object to test</param>
		''' <returns>True if equals, false otherwise.</returns>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			Dim rv As Boolean

			If obj Is Nothing Then
				rv = False
			ElseIf TypeOf (obj) Is Integer Then
				rv = CType(obj, Integer) = Value
			ElseIf TypeOf (obj) Is Geometry3DItemKey Then
				Dim a = CType(obj, Geometry3DItemKey)
				rv = a.Value = Value
			Else
				rv = False
			End If

			Return rv
		End Function

		Public Shared Operator =(ByVal left As Geometry3DItemKey, ByVal right As Geometry3DItemKey) As Boolean
			Dim rv As Boolean
			If Not CObj(left) Is Nothing Then
				' This resolves to the Equals overload that takes a Geometry3DItemKey, so no
				' boxing occurs.
				rv = left.Equals(right)
			Else
				rv = CObj(right) Is Nothing
			End If
			Return rv
		End Operator

		Public Shared Operator <>(ByVal left As Geometry3DItemKey, ByVal right As Geometry3DItemKey) As Boolean
			' Defined through = so that the two operators cannot disagree.
			Return Not (left = right)
		End Operator

		Public Overloads Function Equals(ByVal obj As Geometry3DItemKey) As Boolean
			Return Value = obj.Value
		End Function

		Public Overrides Function ToString() As String
			Return (myKey.ToString)
		End Function

#End Region

	End Structure
End Namespace
