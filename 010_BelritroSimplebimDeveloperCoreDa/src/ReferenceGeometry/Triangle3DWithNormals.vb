' Value type for a triangle whose three corners each carry a position and a normal. Corners keep
' constructor order, cannot be changed afterwards, and can be reduced to a plain Triangle3D when
' only positions matter.
Namespace ReferenceGeometry
	<DebuggerDisplay("V1={Vertex1}, V2={Vertex2}, V3={Vertex3}")>
	Public Structure Triangle3DWithNormals

		Private _vertex1 As Vertex3DWithNormal
		Private _vertex2 As Vertex3DWithNormal
		Private _vertex3 As Vertex3DWithNormal

		Public Sub New(vertex1 As Vertex3DWithNormal, vertex2 As Vertex3DWithNormal, vertex3 As Vertex3DWithNormal)
			Me._vertex1 = vertex1
			Me._vertex2 = vertex2
			Me._vertex3 = vertex3
		End Sub

		Public ReadOnly Property Vertex1() As Vertex3DWithNormal
			Get
				Return _vertex1
			End Get
		End Property

		Public ReadOnly Property Vertex2() As Vertex3DWithNormal
			Get
				Return _vertex2
			End Get
		End Property

		Public ReadOnly Property Vertex3() As Vertex3DWithNormal
			Get
				Return _vertex3
			End Get
		End Property


		''' <summary>
		''' Keeps each corner's position and drops its normal, preserving corner order; Friend
		''' limits callers to the same assembly.
		''' </summary>
		Friend Function ConvertToTriangle3D() As Triangle3D
			Return New Triangle3D(Me.Vertex1.Vertex, Me.Vertex2.Vertex, Me.Vertex3.Vertex)
		End Function

	End Structure

End Namespace
