' Pairs a vertex that carries a normal with three integer IDs, so that the same vertex held by
' different hosts, faces or vertex slots counts as a separate value. The hash is computed once in
' the constructor from all four read-only values. The IEquatable overload compares those same four
' values, so equal objects always share a hash.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

#End Region

Public Class OctreeObject
	Implements IEquatable(Of OctreeObject)

#Region "Construction"

	Public Sub New(vertex As Vertex3DWithNormal, hostID As Int32, faceID As Int32, vertexID As Int32)
		Me.Vertex = vertex
		Me.HostID = hostID
		Me.FaceID = faceID
		Me.VertexID = vertexID
		' The hash is cached because every property is read-only. The IDs are XORed directly, so
		' swapping FaceID and VertexID gives the same hash, but Equals still tells such objects
		' apart.
		Me._hashCode = Me.Vertex.GetHashCode() Xor Me.HostID.GetHashCode() Xor Me.FaceID Xor Me.VertexID
	End Sub

#End Region

#Region "Properties"

	Public ReadOnly Property Vertex() As Vertex3DWithNormal

	Public ReadOnly Property HostID() As Int32

	Public ReadOnly Property FaceID() As Int32

	Public ReadOnly Property VertexID() As Int32

#End Region

#Region "Methods"

	Public Overrides Function GetHashCode() As Int32
		Return Me._hashCode
	End Function

	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Nothing OrElse (Not TypeOf obj Is OctreeObject) Then
			Return False
		End If

		' Both Equals overloads funnel into the typed overload below.
		Return Me.Equals(DirectCast(obj, OctreeObject))
	End Function

	Public Overloads Function Equals(other As OctreeObject) As Boolean Implements IEquatable(Of OctreeObject).Equals
		' Check for null.
		If (other Is Nothing) Then
			Return False
		End If

		' This relies on the inequality operator defined on Vertex3DWithNormal.
		If (Me.Vertex <> other.Vertex) Then
			Return False
		End If

		If (Me.HostID <> other.HostID) Then
			Return False
		End If

		If (Me.FaceID <> other.FaceID) Then
			Return False
		End If

		If (Me.VertexID <> other.VertexID) Then
			Return False
		End If
		Return True
	End Function

#End Region

#Region "Private Stuff"

	Private ReadOnly _hashCode As Int32

#End Region

End Class
