' Represents an infinite plane as a unit normal plus the constant d = -n·p, both fixed when the
' plane is constructed. The hash uses absolute values, and Equals accepts either normal direction.
' A plane built with a flipped normal and a negated constant is therefore treated as the same
' plane.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.Math
Imports Vector3 = Belritro.simplebim.Developer.Core.Math.[Double].Vector3

#End Region

Namespace ReferenceGeometry
	Public Class Plane
		Implements IEquatable(Of Plane)

#Region "Private Fields"

		Private Shared _planeMinimalDistanceTolerance As Double = 0.0
		Private Shared _planeMinimalAngleTolerance As Double = 0.175
		Private _normal As VertexNormal3D
		Private _point As Vertex3D
		Private _shortestDistanceToOrigin As Double
		''' <summary>
		''' Computed only in the constructor, from the rounded normal and the stored constant.
		''' </summary>
		Private ReadOnly _hashCode As Integer

#End Region

#Region "Construction"

		Public Sub New(normal As VertexNormal3D, point As Vertex3D)
			' The point is stored as given, but only its coordinates feed the plane constant.
			Me.Point = point
			Dim normalFinal As New Vector3(normal.Xn, normal.Yn, normal.Zn)
			Dim ptFinal As New Vector3(point.X, point.Y, point.Z)
			normalFinal.Norm()

			' Rounding to six decimals, then narrowing to Single, makes almost-equal normals
			' identical, which the exact comparisons in Equals rely on.
			Dim x As Single = System.Math.Round(normalFinal.X, 6)
			Dim y As Single = System.Math.Round(normalFinal.Y, 6)
			Dim z As Single = System.Math.Round(normalFinal.Z, 6)
			Me.Normal = New VertexNormal3D(x, y, z)
			' For example, normal (0,0,2) through point (1,1,3) normalizes to (0,0,1), giving d =
			' -3.
			Me._shortestDistanceToOrigin = -x * ptFinal.X - y * ptFinal.Y - z * ptFinal.Z
			' Absolute values make (n, d) and (-n, -d) hash alike, matching the flipped-normal
			' case in Equals.
			Me._hashCode = (System.Math.Abs(x)).GetHashCode Xor (System.Math.Abs(y)).GetHashCode Xor (System.Math.Abs(z)).GetHashCode Xor (System.Math.Abs(_shortestDistanceToOrigin)).GetHashCode
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Assigning Normal or Point later does not recompute the plane constant or the hash.
		''' </summary>
		Public Property Normal() As VertexNormal3D
			Get
				Return _normal
			End Get
			Set(value As VertexNormal3D)
				_normal = value
			End Set
		End Property

		Public Property Point() As Vertex3D
			Get
				Return _point
			End Get
			Set(value As Vertex3D)
				_point = value
			End Set
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' This is perhaps not the optimal solution, but is sufficient for the moment
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return _hashCode
		End Function

		Public Overloads Function Equals(other As Plane) As Boolean Implements IEquatable(Of Plane).Equals
			' Check for null.
			If (other Is Nothing) Then
				Return False
			End If
			' Rejects quickly before any vector arithmetic is done.
			If (Me._hashCode <> other._hashCode) Then
				Return False
			End If

			Dim vThis = New Vector3(Me._normal.Xn, Me._normal.Yn, Me._normal.Zn)
			Dim vOther = New Vector3(other._normal.Xn, other._normal.Yn, other._normal.Zn)
			' An exactly zero cross product means the normals are parallel, either pointing the
			' same way or opposite ways.
			If (vThis.Cross(vOther).Length() <> 0) Then
				Return False
			End If

			' Normals pointing the same way must have equal constants. Opposite normals need
			' negated constants, as in (0,0,1) with d = -3 against (0,0,-1) with d = 3.
			If (vThis.Dot(vOther) > 0) Then
				If Me._shortestDistanceToOrigin <> other._shortestDistanceToOrigin Then
					Return False
				End If
				Return True
			End If

			If Me._shortestDistanceToOrigin <> -other._shortestDistanceToOrigin Then
				Return False
			End If
			Return True
		End Function

		Private Function IsOnPlane(a As Vertex3D) As Boolean
			Dim tolerance As Double = _planeMinimalDistanceTolerance
			Dim v As New Vector3(a.X, a.Y, a.Z)
			Dim n = Me.Normal
			Dim n2 As New Vector3(n.Xn, Me.Normal.Yn, Me.Normal.Zn)
			Dim def = -n2.X * v.X - n2.Y * v.Y - n2.Z * v.Z
			If Not (def > -tolerance) Then
				Return False
			End If
			If Not (def < tolerance) Then
				Return False
			End If
			Return True
		End Function

		Public Function GetShortestDistanceToOriginVector() As Vector3
			Dim normal As VertexNormal3D = Me.Normal
			Dim result As New Vector3(normal.Xn, Me.Normal.Yn, Me.Normal.Zn)
			' Scales the normal by d, so the plane from the earlier example gives (0,0,-3).
			Return result * Me._shortestDistanceToOrigin
		End Function

		Public Function GetShortestDistanceToOrigin() As Double
			Return Me._shortestDistanceToOrigin
		End Function

#End Region

#Region "Operators"

		Public Shared Operator =(left As Plane, right As Plane) As Boolean
			If left Is Nothing Then
				Return (right Is Nothing)
			End If

			' When right is Nothing, Equals returns False.
			Return left.Equals(right)
		End Operator

		Public Shared Operator <>(left As Plane, right As Plane) As Boolean
			Return Not (left = right)
		End Operator

#End Region

	End Class
End Namespace
