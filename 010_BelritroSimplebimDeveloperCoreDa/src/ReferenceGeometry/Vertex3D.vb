' Immutable 3D point with value equality and a total ordering, so it can serve as a key in hashed
' or sorted collections. The hash is computed once in the constructor, and Equals, GetHashCode and
' CompareTo all read it first before falling back to comparing X, Y and Z.
Namespace ReferenceGeometry
	<DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
	Public Structure Vertex3D
		Implements IComparable(Of Vertex3D)
		Implements IEquatable(Of Vertex3D)

		Private _x As Double
		Private _y As Double
		Private _z As Double


		''' <summary>
		''' Filled in once by the constructor from the three coordinates; it stays valid because the
		''' coordinates cannot change after construction.
		''' </summary>
		Private _hashcode As Integer
		Public Sub New(x As Double, y As Double, z As Double)
			_x = x
			_y = y
			_z = z
			_hashcode = x.GetHashCode Xor y.GetHashCode Xor z.GetHashCode
		End Sub

		Public ReadOnly Property X As Double
			Get
				Return _x
			End Get
		End Property
		Public ReadOnly Property Y As Double
			Get
				Return _y
			End Get
		End Property
		Public ReadOnly Property Z As Double
			Get
				Return _z
			End Get
		End Property


		Public Overloads Function Equals(obj As Vertex3D) As Boolean Implements IEquatable(Of Vertex3D).Equals
			' Equal coordinates always yield the same cached hash, so a mismatch proves inequality
			' without comparing the three doubles.
			If obj._hashcode <> _hashcode Then Return False
			If obj.X <> X Then Return False
			If obj.Y <> Y Then Return False
			Return obj.Z = Z
		End Function

		Public Overrides Function GetHashCode() As Integer
			Return _hashcode
		End Function

		Public Overloads Shared Operator =(left As Vertex3D, right As Vertex3D) As Boolean
			If CObj(left) Is Nothing Then
				Return CObj(right) Is Nothing
			End If
			Return left.Equals(right)
		End Operator

		Public Overloads Shared Operator <>(left As Vertex3D, right As Vertex3D) As Boolean
			Return Not (left = right)
		End Operator


		''' <summary>
		''' Orders by cached hash first and only then by X, Y, Z, so sorted results do not follow
		''' spatial order; equal vertices still compare as 0, matching Equals.
		''' </summary>
		Public Function CompareTo(other As Vertex3D) As Integer Implements IComparable(Of Vertex3D).CompareTo
			If Me._hashcode > other._hashcode Then Return 1
			If Me._hashcode < other._hashcode Then Return -1
			If Me.X > other.X Then Return 1
			If Me.X < other.X Then Return -1
			If Me.Y > other.Y Then Return 1
			If Me.Y < other.Y Then Return -1
			If Me.Z > other.Z Then Return 1
			If Me.Z < other.Z Then Return -1
			Return 0
		End Function

		Public Overrides Function ToString() As String
			Return String.Format("Vertex3D (X = {0}, Y = {1}, Z = {2})", X, Y, Z)
		End Function
	End Structure
End Namespace
