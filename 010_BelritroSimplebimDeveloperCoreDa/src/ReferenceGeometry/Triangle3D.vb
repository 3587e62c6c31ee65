' Immutable value type that stores three Vertex3D corners in the order they were passed to the
' constructor and exposes them only through read-only properties.
Namespace ReferenceGeometry
	Public Structure Triangle3D

		Private _vertex1 As Vertex3D
		Private _vertex2 As Vertex3D
		Private _vertex3 As Vertex3D

		Public Sub New(vertex1 As Vertex3D, vertex2 As Vertex3D, vertex3 As Vertex3D)
			Me._vertex1 = vertex1
			Me._vertex2 = vertex2
			Me._vertex3 = vertex3
		End Sub

		Public ReadOnly Property Vertex1() As Vertex3D
			Get
				Return _vertex1
			End Get
		End Property

		Public ReadOnly Property Vertex2() As Vertex3D
			Get
				Return _vertex2
			End Get
		End Property

		Public ReadOnly Property Vertex3() As Vertex3D
			Get
				Return _vertex3
			End Get
		End Property


		''' <summary>
		''' Combines the three corner hashes with XOR, so the same corners in any order give the
		''' same hash; two identical corners cancel, e.g. corners A, A, B hash to B's hash alone.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return _vertex1.GetHashCode Xor _vertex2.GetHashCode Xor _vertex3.GetHashCode
		End Function
	End Structure
End Namespace
