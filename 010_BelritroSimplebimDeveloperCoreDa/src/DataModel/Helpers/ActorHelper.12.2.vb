Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Items
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Utility
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper

#Region "Public Methods"
		''' <summary>
		''' Only X and Y are read, so the result is the area projected onto the XY plane. Needs at
		''' least two values, and the length must be a whole number of strides.
		''' </summary>
		Public Shared Function GetConvexPolygonArea(points() As Double, ByVal pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Double
			Dim i As Integer = 0
			Dim shift As Integer = 0
			' Stride per point is 2 for XY, 3 for XYZ and 6 for XYZ plus normal. The loop starts
			' at the second point.
			If pointsHaveZ Then
				If Not hasNormals Then
					i = 3
					shift = 3
				Else
					i = 6
					shift = 6
				End If
			Else
				If hasNormals Then
					' Normals without Z is not a supported layout, and -1 signals it.
					Return -1.0
				End If
				i = 2
				shift = 2
			End If
			Dim at = 0.0
			Dim x0 = points(0)
			Dim y0 = points(1)
			While i < points.Length
				Dim xi = points(i)
				Dim yi = points(i + 1)
				i += shift
				' Trapezoid (shoelace) term. The sum is twice the signed area, so winding order
				' only flips the sign. For the unit square (0,0),(1,0),(1,1),(0,1) the sum is -2,
				' giving an area of 1.
				at += ((xi - x0) * (yi + y0))
				x0 = xi
				y0 = yi
			End While
			' The closing edge is added only when the ring is not already closed, so a repeated
			' first point is not counted twice.
			If points(0) <> x0 OrElse points(1) <> y0 Then
				at += ((points(0) - x0) * (points(1) + y0))
			End If
			Return System.Math.Abs(at / 2.0)
		End Function

		Public Shared Function GetConvexPolygonArea(points() As Double, ByVal pointsHaveZ As Boolean) As Double
			Return GetConvexPolygonArea(points, pointsHaveZ, False)
		End Function

		Public Shared Function GetPolygonPerimeter(points() As Double, ByVal pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Double
			Dim i As Integer = 0
			Dim shift As Integer = 0
			If pointsHaveZ Then
				If Not hasNormals Then
					i = 3
					shift = 3
				Else
					i = 6
					shift = 6
				End If
			Else
				If hasNormals Then
					Return -1.0
				End If
				i = 2
				shift = 2
			End If
			Dim length = 0.0
			Dim x0 = points(0)
			Dim y0 = points(1)
			Dim l1 = New Vector3(x0, y0, 0)
			While i < points.Length
				Dim xi = points(i)
				Dim yi = points(i + 1)
				Dim l2 = New Vector3(xi, yi, 0)
				i += shift
				length += System.Math.Abs((l2 - l1).Length)
				x0 = xi
				y0 = yi
				l1 = New Vector3(x0, y0, 0)
			End While
			' Same closing-edge rule as the area.
			If points(0) <> x0 OrElse points(1) <> y0 Then
				Dim l2 = New Vector3(points(0), points(1), 0)
				length += System.Math.Abs((l2 - l1).Length)
			End If
			Return length
		End Function

		Public Shared Function GetPolygonPerimeter(points() As Double, ByVal pointsHaveZ As Boolean) As Double
			Return GetPolygonPerimeter(points, pointsHaveZ, False)
		End Function

		Public Sub GetReferenceGeometryDecimals(ByVal model As Model, ByRef decimals As Integer)
			Select Case model.LengthUnit.Name
				Case DimensionalUnitName.Meter
					decimals = 3
				Case DimensionalUnitName.Centimeter
					decimals = 1
				Case DimensionalUnitName.Millimeter
					decimals = 0
				Case DimensionalUnitName.Yard
					decimals = 3
				Case DimensionalUnitName.Inch
					decimals = 2
				Case DimensionalUnitName.Foot
					decimals = 1
				Case Else
					' Units not listed fall back to 3 decimals.
					decimals = 3
			End Select
		End Sub

#End Region

#Region "Extension methods"

#End Region

#Region "Private methods"
		Private Shared Function InvokeEvaluateBoolOp(ByVal p1 As Long, ByVal p2 As Long, ByVal pRes As Long, ByVal op As BooleanOperationType) As Long
			Dim superClass As Long
			Dim parents1() As Long
			Dim res As Long
			Dim mp1 As Long
			Dim mOp As Long
			Dim mp2 As Long
			Dim parents2() As Long

			' The class and properties are looked up through p1. p2 and pRes become the two
			' object-valued properties of the new instance, and op is stored as its Long value.
			superClass = GeometryKernel.GetClassByName(p1, c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.TQZ8TEcGv(42808))
			mp1 = GeometryKernel.GetPropertyByName(p1, c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.TQZ8TEcGv(42848))
			mp2 = GeometryKernel.GetPropertyByName(p1, c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.TQZ8TEcGv(42874))
			mOp = GeometryKernel.GetPropertyByName(p1, c37dTWjlBlLpZHqC5OY.I4lOXFjSJN0Jo1qOKSQ.TQZ8TEcGv(42902))
			res = GeometryKernel.CreateInstance(superClass, String.Empty)
			parents1 = New Long(0) {}
			parents1(0) = p2
			parents2 = New Long(0) {}
			parents2(0) = pRes
			GeometryKernel.SetObjectTypeProperty(res, mp1, parents1, 1)
			GeometryKernel.SetObjectTypeProperty(res, mp2, parents2, 1)
			GeometryKernel.SetDataTypeProperty(res, mOp, CType(CLng(op), Object), 1)
			Return res
		End Function


#End Region
	End Class
End Namespace
