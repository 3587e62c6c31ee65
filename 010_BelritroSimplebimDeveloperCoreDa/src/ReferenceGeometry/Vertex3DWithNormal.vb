' Pairs a Vertex3D position with a VertexNormal3D direction as one immutable value. The six
' coordinate properties forward to those two parts, and equality, hashing and ordering are built
' by combining the parts' own comparisons, with position deciding first and the normal acting only
' as a tiebreaker.
Namespace ReferenceGeometry
	<DebuggerDisplay("X={X}, Y={Y}, Z={Z}, Xn={Xn}, Yn={Yn}, Zn={Zn}")>
	Public Structure Vertex3DWithNormal
		Implements IComparable(Of Vertex3DWithNormal)
		Implements IEquatable(Of Vertex3DWithNormal)

		''' <summary>
		''' Both parts are set only in a constructor, so the vertex's identity never changes after
		''' it is built.
		''' </summary>
		Private _vertex As Vertex3D
		Private _normal As VertexNormal3D


		Public Sub New(x As Double, y As Double, z As Double, xn As Double, yn As Double, zn As Double)
			_vertex = New Vertex3D(x, y, z)
			_normal = New VertexNormal3D(xn, yn, zn)
		End Sub

		''' <summary>
		''' Reuses an existing normal, letting several vertices share one normal value.
		''' </summary>
		Public Sub New(x As Double, y As Double, z As Double, normal As VertexNormal3D)
			_vertex = New Vertex3D(x, y, z)
			_normal = normal
		End Sub

		Public Sub New(vertex As Vertex3D, normal As VertexNormal3D)
			_vertex = vertex
			_normal = normal
		End Sub

		Public ReadOnly Property Vertex() As Vertex3D
			Get
				Return _vertex
			End Get
		End Property

		Public ReadOnly Property Normal() As VertexNormal3D
			Get
				Return _normal
			End Get
		End Property

		Public ReadOnly Property X As Double
			Get
				Return _vertex.X
			End Get
		End Property
		Public ReadOnly Property Y As Double
			Get
				Return _vertex.Y
			End Get
		End Property
		Public ReadOnly Property Z As Double
			Get
				Return _vertex.Z
			End Get
		End Property

		''' <summary>
		''' Normal components come straight from the stored VertexNormal3D rather than being derived
		''' from the position.
		''' </summary>
		Public ReadOnly Property Xn As Double
			Get
				Return _normal.Xn
			End Get
		End Property
		Public ReadOnly Property Yn As Double
			Get
				Return _normal.Yn
			End Get
		End Property
		Public ReadOnly Property Zn As Double
			Get
				Return _normal.Zn
			End Get
		End Property


		Public Overloads Function Equals(obj As Vertex3DWithNormal) As Boolean Implements IEquatable(Of Vertex3DWithNormal).Equals
			' Both position and normal must match; two vertices at the same point with different
			' normals are unequal.
			Return Vertex = obj.Vertex AndAlso Normal = obj.Normal
		End Function

		Public Overrides Function GetHashCode() As Integer
			' XOR of the two part hashes; equal pairs always give equal hashes because Equals
			' requires both parts to be equal.
			Return Vertex.GetHashCode Xor Normal.GetHashCode
		End Function

		Public Overloads Shared Operator =(left As Vertex3DWithNormal, right As Vertex3DWithNormal) As Boolean
			If CObj(left) Is Nothing Then
				Return CObj(right) Is Nothing
			End If
			Return left.Equals(right)
		End Operator

		Public Overloads Shared Operator <>(left As Vertex3DWithNormal, right As Vertex3DWithNormal) As Boolean
			Return Not (left = right)
		End Operator


		''' <summary>
		''' Compares positions first and consults the normal only when positions are equal, so
		''' vertices group by point and then by normal when sorted.
		''' </summary>
		Public Function CompareTo(other As Vertex3DWithNormal) As Integer Implements IComparable(Of Vertex3DWithNormal).CompareTo
			Dim result As Integer
			Dim vertexComparisonResult = Vertex.CompareTo(other.Vertex)
			If vertexComparisonResult = 0 Then
				result = Normal.CompareTo(other.Normal)
			Else
				' Vertex3D.CompareTo only returns -1, 0 or 1, so these two cases cover every
				' nonzero position result.
				Select Case vertexComparisonResult
					Case 1 : Return 1
					Case -1 : Return -1
				End Select
			End If
			Return result
		End Function

		Public Overrides Function ToString() As String
			Return String.Format("Vertex3DWithNormal (X = {0}, Y = {1}, Z = {2}, Xn = {3}, Yn = {4}, Zn = {5})", X, Y, Z, Xn, Yn, Zn)
		End Function
	End Structure
End Namespace
