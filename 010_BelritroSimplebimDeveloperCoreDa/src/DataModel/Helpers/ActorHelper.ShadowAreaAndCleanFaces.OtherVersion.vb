Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units

' Members of ActorHelper.ActorFromInstance.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
	Partial Public NotInheritable Class ActorHelper

		''' <summary>
		''' Try to calculate the shadow area of the Actor3D that represents the instances, with the plane.
		''' Also output all the face objects and the shadow instance that is created for the shadow area.
		''' Note: when the special opening area or count need calculating, the smallInnerBoundaries will store the special openings as an array of pairs of doubles.
		''' When the plane has normal (0, 0, 1) no transformationUsed will be output, it is set to Nothing.
		''' </summary>
		''' <param name="owlModel">The available owl model pointer.</param>
		''' <param name="instances">A list of owl instances.</param>
		''' <param name="plane">The intersection plane.</param>
		''' <param name="specialOpeningAreaThreshold">The threshold area for openings considered special (like doors). If this equals 0, the special opening area will default to total opening area.</param>
		''' <param name="grossArea">The output gross area, the total face area without counting the openings.</param>
		''' <param name="netArea">The output net area, the total face area after subtracting all openings. </param>
		''' <param name="openingArea">The output opening area, the sum of all opening areas.</param>
		''' <param name="numberOfOpenings">The output number of openings.</param>
		''' <param name="specialOpeningArea">The output special opening area.</param>
		''' <param name="specialOpeningCount">The output special opening count.</param>
		''' <param name="outerPerimeter">The output outer perimeter, the sum of the lengths of the outer rims of the faces after the plane intersection.</param>
		''' <param name="innerPerimeter">The output inner perimeter, the sum of the lengths of the inner rims of the faces after the plane intersection.</param>
		''' <param name="faces">The output faces.</param>
		''' <param name="smallInnerBoundaries">The output small inner boundaries which could indicate special openings (doors) without counting the big inner boundaries which could indicate the void thickness of the walls.</param>
		''' <param name="transformationUsed">The output transformation matrix used, the 4x4 matrix made with the plane normal. Its inverse is used to transform the faces. When the plane has normal (0, 0, 1) it is Nothing.</param>
		''' <param name="shadowInstance">The output shadow instance.</param>
		''' <param name="boolean2DInstance">The input/output boolean2D instance to be used for the operations. If there is no input boolean2D instance, need to create and output one here. The user of the method should dispose this instance if it is used as an input argument.</param>
		''' <returns>True if succeeded in getting the shadow area, false otherwise.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function TryCalculateShadowArea(owlModel As Long, instances() As Long, plane As Plane, specialOpeningAreaThreshold As Double,
									ByRef grossArea As Double, ByRef netArea As Double, ByRef openingArea As Double,
									ByRef numberOfOpenings As Integer, ByRef specialOpeningArea As Double, ByRef specialOpeningCount As Integer,
									ByRef outerPerimeter As Double, ByRef innerPerimeter As Double, ByRef faces As List(Of Face), ByRef smallInnerBoundaries As List(Of Double()),
									ByRef transformationUsed As Matrix4, ByRef shadowInstance As Long, ByRef boolean2DInstance As Long) As Boolean
			' First create a shadow for the actor and get the rim faces.
			Dim rimFaces As New List(Of Face)
			' Success is judged by whether any rim faces were collected. With none, the method
			' returns False and leaves every area and perimeter output untouched.
			TryCreateShadow(owlModel, instances, String.Empty, True, plane, True, True, rimFaces, shadowInstance)

			If rimFaces.Count <= 0 Then
				Return False
			End If

			' Create a list of faces for the transformed rim faces.
			Dim transformedRimFaces As New List(Of Face)

			' Set the early offset so it can be used by the end of this method.
			Dim offset As Double = 0

			Dim planeNormal As VertexNormal3D = plane.Normal
			' Xn and Yn must be exactly 0, but Zn only needs a magnitude above 0.99999, so both
			' upward and downward normals skip the transformation. CleanFaces instead requires Zn
			' to be exactly 1.
			If planeNormal.Xn = 0 AndAlso planeNormal.Yn = 0 AndAlso System.Math.Abs(planeNormal.Zn) > 0.99999 Then
				' The plane normal is (0, 0, 1) or (0, 0, -1), so there is no need to do a transformation.
				transformationUsed = Nothing

				' This is the same list object, not a copy, so the faces output may be the
				' rimFaces list itself.
				transformedRimFaces = rimFaces
			Else
				' The plane normal is not (0, 0, 1) so use the transformation method to obtain the area.

				' Get the transformation matrix from plane normal.
				Dim matrixFromNormal As Matrix4 = GetMatrixFromNormal(plane.Normal)

				' Get the inverse matrix.
				Dim matrixForTransformation As Matrix4 = Inverse(matrixFromNormal)

				' transformationUsed is assigned inside the loop. Because rimFaces is non-empty
				' here, it is always set at least once in this branch.
				For Each rimFace In rimFaces
					Dim transformedFace As Face = Nothing

					' Set the matrix output variable.
					transformationUsed = matrixFromNormal

					' offset is overwritten on each call, so the value applied to the union result
					' is the one from the last face.
					GetTransformedFace(rimFace, matrixForTransformation, False, transformedFace, offset)

					' Add the transformed face to the list.
					transformedRimFaces.Add(transformedFace)
				Next
			End If

			' If the rim faces is more than 1, make the operation to ensure that there is only one face.
			If transformedRimFaces.Count = 1 Then
				' Calculate the values of the actor.
				GetNetAndOpeningAreaSum(transformedRimFaces, specialOpeningAreaThreshold, grossArea, netArea, openingArea, numberOfOpenings, specialOpeningArea, specialOpeningCount, outerPerimeter, innerPerimeter, smallInnerBoundaries)

				faces = transformedRimFaces
			Else
				' Try to unify the faces to have unique faces.
				Dim unifiedFaces As List(Of Face) = Nothing
				' If the union fails, the sums fall back to the unmerged transformed faces.
				If TryBooleanOperation2DUnion(owlModel, transformedRimFaces, True, True, unifiedFaces, boolean2DInstance) = True Then
					' Set the offset to the unified faces.
					For Each unifiedFace In unifiedFaces
						' In the upward or downward normal branch offset stays 0.
						unifiedFace.SetOffset(offset)
					Next

					' Calculate the values of the actor.
					GetNetAndOpeningAreaSum(unifiedFaces, specialOpeningAreaThreshold, grossArea, netArea, openingArea, numberOfOpenings, specialOpeningArea, specialOpeningCount, outerPerimeter, innerPerimeter, smallInnerBoundaries)

					faces = unifiedFaces
				Else
					' Calculate the values of the actor.
					GetNetAndOpeningAreaSum(transformedRimFaces, specialOpeningAreaThreshold, grossArea, netArea, openingArea, numberOfOpenings, specialOpeningArea, specialOpeningCount, outerPerimeter, innerPerimeter, smallInnerBoundaries)

					faces = transformedRimFaces
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' Try to clean the multiple faces by union in one general face.<br/>
		''' Works better when all the faces have been transformed to the same world (for example the x-y plane).<br/>
		''' If the plane normal is not (0, 0, 1), outputs the matrix made from the plane normal to the transformationMatrix out parameter.<br/>
		''' If the face union fails, it returns the transformed faces.
		''' </summary>
		''' <param name="owlModel">The available owl model pointer.</param>
		''' <param name="faceObjects">The face objects to be transformed.</param>
		''' <param name="plane">The plane for which to do the transformation.</param>
		''' <param name="includeNormals">Whether to include the normals in the process.</param>
		''' <param name="transformationMatrix">The output parameter to be set to the transformation matrix.</param>
		''' <param name="boolean2DInstance">The input/output boolean2D instance to be used for the operations. If there is no input boolean2D instance, need to create and output one here. The user of the method should dispose this instance if it is used as an input argument.</param>
		''' <returns>The resulting single face or if the union failed, the transformed faces.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function CleanFaces(owlModel As Long, faceObjects As List(Of Face), plane As Plane,
										  includeNormals As Boolean, ByRef transformationMatrix As Matrix4,
										  ByRef boolean2DInstance As Long) As List(Of Face)
			' Invalid input returns Nothing rather than an empty list, so callers must check for
			' Nothing.
			If owlModel = 0 Then
				Return Nothing
			End If
			If faceObjects Is Nothing OrElse faceObjects.Count = 0 Then
				Return Nothing
			End If
			If plane Is Nothing Then
				Return Nothing
			End If

			' Initialize the list of faces that are transformed
			Dim transformedFaces As New List(Of Face)

			' IMPORTANT!! We need to transform these faces if the plane normal is not 0, 0, 1!

			' Check the normal of the plane.
			Dim planeNormal As VertexNormal3D = plane.Normal
			' Only an exact (0, 0, 1) normal skips the transformation. In that case
			' transformationMatrix is not assigned and keeps whatever the caller passed.
			If planeNormal.Xn = 0 AndAlso planeNormal.Yn = 0 AndAlso planeNormal.Zn = 1 Then
				' If the normal is not different just set the transformed faces variable as the input faces.
				transformedFaces = faceObjects
			Else
				' The plane has a different normal so we need to transform the faces.

				' Get the transformation matrix.
				Dim matrixFromNormal As Matrix4 = GetMatrixFromNormal(plane.Normal)

				' Get the inverse matrix.
				Dim transformationMatrix4 As Matrix4 = Inverse(matrixFromNormal)

				' Set the matrix output variable.
				transformationMatrix = matrixFromNormal

				For Each faceObject In faceObjects
					Dim transformedFace As Face = Nothing
					' The offset from the transformation is discarded here, unlike in
					' TryCalculateShadowArea.
					Dim offset As Double = 0

					' Create the new transformed face.
					GetTransformedFace(faceObject, transformationMatrix4, False, transformedFace, offset)

					' Add the transformed face to the list.
					transformedFaces.Add(transformedFace)
				Next
			End If

			' If the count of transformed faces is 1 just return them, else we need to call the boolean 2D union operation to compact them into faces if possible.
			If transformedFaces.Count = 1 Then
				' A single face skips the union entirely, and boolean2DInstance is not touched.
				Return transformedFaces
			End If

			' After all transformations it is time to try to make an union from the 2D faces
			Dim booleanOpFaces As List(Of Face) = Nothing
			' On failure the transformed, unmerged faces are returned rather than Nothing.
			Dim booleanOpFound As Boolean = TryBooleanOperation2DUnion(owlModel, transformedFaces, includeNormals, True, booleanOpFaces, boolean2DInstance)
			If booleanOpFound = True Then
				' Set the output faces
				Return booleanOpFaces
			End If

			' Returns the faces
			Return transformedFaces
		End Function

End Class
End Namespace
