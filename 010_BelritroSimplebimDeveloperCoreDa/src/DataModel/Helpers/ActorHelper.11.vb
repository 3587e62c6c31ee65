Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units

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

		''' <summary>
		''' Try to get net area, opening area, gross area, special opening area and the number of openings for the bunch of faces.
		''' </summary>
		''' <param name="faceObjects">Input face objects whose values need to be summed.</param>
		''' <param name="specialOpeningAreaThreshold">The threshold area for openings considered special (like doors). If this equals 0, the special opening area will default to total opening area.</param>
		''' <param name="grossArea">Output double gross area.</param>
		''' <param name="netArea">Output double net area.</param>
		''' <param name="openingArea">Output double opening area.</param>
		''' <param name="numberOfOpenings">Output int number of openings.</param>
		''' <param name="specialOpeningArea">The output special opening area.</param>
		''' <param name="specialOpeningCount">The output special opening count.</param>
		''' <param name="outerPerimeter">The output outer perimeter.</param>
		''' <param name="innerPerimeter">The output inner perimeter.</param>
		''' <param name="smallInnerBoundaries">The output small inner boundaries which could indicate special openings (doors) without counting the big inner boundaries which could indicate the void thickness of the walls.</param>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Private Shared Sub GetNetAndOpeningAreaSum(faceObjects As List(Of Face), specialOpeningAreaThreshold As Double,
									  ByRef grossArea As Double, ByRef netArea As Double, ByRef openingArea As Double,
									  ByRef numberOfOpenings As Integer,
									  ByRef specialOpeningArea As Double, ByRef specialOpeningCount As Integer,
									  ByRef outerPerimeter As Double, ByRef innerPerimeter As Double,
									  ByRef smallInnerBoundaries As List(Of Double()))
			' Every output is added to with += and never reset. Callers must start from zero, or
			' reusing the same variables across calls accumulates totals.
			For Each faceObject In faceObjects

				' Add the gross area.
				grossArea += faceObject.GetGrossArea

				' Add the net area.
				netArea += faceObject.GetNetArea

				' Add the special opening area.
				Dim localSpecialOpeningCount As Integer = 0
				' localSpecialOpeningCount is reset to 0 for each face, so only this face's count
				' is added to the total.
				specialOpeningArea += faceObject.GetSpecialOpeningAreaAndCount(specialOpeningAreaThreshold, localSpecialOpeningCount, smallInnerBoundaries)
				specialOpeningCount += localSpecialOpeningCount

				' Add the opening area.
				openingArea += faceObject.GetOpeningArea

				' Add the number of openings.
				numberOfOpenings += faceObject.GetNumberOfOpenings

				' Add the outer perimeter.
				outerPerimeter += faceObject.GetOuterPerimeter

				' Add the inner perimeter.
				innerPerimeter += faceObject.GetInnerPerimeter
			Next
		End Sub

		''' <summary>
		''' Try to create an actor object from the owl instance.<br/>
		''' Initially resets the parameter actor and then adds to it a branch node with the leaf node created from the geometry arrays for the provided owl instance.<br/>
		''' Uses the provided rounding decimal value to round up the values used for getting hash code and it also tries to calculate the AABB.
		''' </summary>
		''' <param name="instance">The owl instance to be used.</param>
		''' <param name="owlModel">The available owl model pointer.</param>
		''' <param name="model">The available model.</param>
		''' <param name="decimals">The rounding decimal value to be passed to the get hash and AABB method.</param>
		''' <param name="includeNormalsToFaces">Whether to include the normals in the process.</param>
		''' <param name="actor">The ouput actor object.</param>
		''' <returns>True if succeeded to create a basic actor object, false otherwise.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function TryGetActorFromInstance(instance As Long, owlModel As Long, model As Model, decimals As Integer, includeNormalsToFaces As Boolean,
								   ByRef actor As Actor3D) As Boolean
			Dim vertices() As Double = Nothing
			Dim indexGeoms() As Integer = Nothing
			Dim indexFaces() As Integer = Nothing
			Dim indexVertices() As Integer = Nothing

			Dim numberGeoms As Integer = 0
			Dim numberVerticesGeom As Integer = 0
			Dim numberFaces As Integer = 0
			Dim numberVertices As Integer = 0

			' Get the geometry arrays from the instances.
			Dim successfulArrays As Boolean = TryGetGeometryArraysForOwlInstance(owlModel, instance, includeNormalsToFaces, numberGeoms, numberVerticesGeom, numberFaces, numberVertices,
																				 vertices, indexGeoms, indexFaces, indexVertices)

			' Below, numberVerticesGeom is divided by 3 to give a vertex count. / is floating
			' division and CInt rounds to nearest, so 36 gives 12.
			If successfulArrays Then
				' Create aabb array of 6 doubles.
				Dim aabb(5) As Double
				Dim hashcode As Long = 0&

				' Calculate the hash code and the aabbox of the actor.
				getAABBAndHashcode(model, decimals, vertices, numberGeoms, aabb, hashcode, includeNormalsToFaces)

				' If the vertices fail the bounding box check, aabb keeps its initial zeros, and
				' the hash code is still whatever the loop produced.
				Dim aabbox As New ReferenceGeometry.AxisAlignedBoundingBox(aabb(0), aabb(1), aabb(2), aabb(3), aabb(4), aabb(5))

				' Create the branch node for the leaf node.
				Dim branchNode As ReferenceGeometry.Geometry3DBranchNode = model.ReferenceGeometry3D.Nodes.CreateAddBranchNode()

				' Create the leaf node from the geometry arrays.
				Dim createdLeafNode As ReferenceGeometry.Geometry3DLeafNode = branchNode.AddChildLeafNode(vertices, indexGeoms, indexFaces, indexVertices, Nothing, numberGeoms,
																				CInt(numberVerticesGeom / 3), numberFaces, numberVertices, 0, includeNormalsToFaces,
																				aabbox, hashcode)

				' The new actor shows the branch node and is added to the model's actors.
				actor = model.ReferenceGeometry3D.Actors.Add(branchNode.Key)

				' The actor is only replaced and added to the scene when the geometry arrays were
				' obtained. On False the incoming actor is untouched.
				Return True
			Else
				' When the geometry arrays cannot be obtained, no actor or node is created.
				Return False
			End If
		End Function

		''' <summary>
		''' Try to add a leaf node to the geometry parameter node from the owl instance.<br/>
		''' First gets the geometry arrays of the owl instance. If succeeds, it tries to create a new leaf node from these.<br/>
		''' Uses the provided rounding decimal value to round up the values used for getting hash code and it also tries to calculate the AABB.
		''' </summary>
		''' <param name="instance">The owl instance to be used.</param>
		''' <param name="owlModel">The available owl model pointer.</param>
		''' <param name="model">The available model.</param>
		''' <param name="decimals">The rounding decimal value to be passed to the get hash and AABB method.</param>
		''' <param name="includeNormalsToFaces">Whether to include the normals in the process.</param>
		''' <param name="geometryNode">The parent geometry node to have the created leaf node added in it.</param>
		''' <returns>True if succeeded to add a basic leaf node, false otherwise.</returns>
		<CLSCompliant(False)>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function TryAddLeafNode3DToGeometryNodeFromInstance(instance As Long, owlModel As Long, model As Model, decimals As Integer, includeNormalsToFaces As Boolean, geometryNode As Geometry3DBranchNode) As Boolean
			Dim vertices() As Double = Nothing
			Dim indexGeoms() As Integer = Nothing
			Dim indexFaces() As Integer = Nothing
			Dim indexVertices() As Integer = Nothing

			Dim numberGeoms As Integer = 0
			Dim numberVerticesGeom As Integer = 0
			Dim numberFaces As Integer = 0
			Dim numberVertices As Integer = 0

			' Get the geometry arrays from the instances.
			Dim successfulArrays As Boolean = TryGetGeometryArraysForOwlInstance(owlModel, instance, includeNormalsToFaces, numberGeoms, numberVerticesGeom, numberFaces, numberVertices,
																				 vertices, indexGeoms, indexFaces, indexVertices)

			' Unlike TryGetActorFromInstance, the leaf node is created directly under geometryNode
			' with no intermediate branch node.
			If successfulArrays Then
				' Create aabb array of 6 doubles.
				Dim aabb(5) As Double
				Dim hashcode As Long = 0&

				' Calculate the hash code and the aabbox of the leaf node.
				getAABBAndHashcode(model, decimals, vertices, numberGeoms, aabb, hashcode, True)

				' Create the leaf node from the geometry arrays.
				Dim createdLeafNode As ReferenceGeometry.Geometry3DLeafNode = geometryNode.AddChildLeafNode(vertices, indexGeoms, indexFaces, indexVertices, Nothing, numberGeoms,
																				CInt(numberVerticesGeom / 3), numberFaces, numberVertices, 0, includeNormalsToFaces,
																				New ReferenceGeometry.AxisAlignedBoundingBox(aabb(0), aabb(1), aabb(2), aabb(3), aabb(4), aabb(5)),
																				hashcode)

				Return True
			Else
				' Nothing is added to geometryNode when the geometry arrays cannot be obtained.
				Return False
			End If
		End Function

		''' <summary>
		''' Try to get decimals for geometry optimization.
		''' </summary>
		''' <param name="model">The current model.</param>
		''' <returns>The rounding decimal value.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function GetRoundingDecimalsForGeometryOptimization(model As Model) As Integer
			' Every metric case rounds to one millimetre: Mm to 0 decimals, Cm to 1, Dm to 2 and M
			' to 3. In rounds to 0.1 inch and Ft to 0.001 foot. Any other unit falls back to 3
			' decimals, as for metres.
			Dim DimUnitName As DimensionalUnitName = model.ReferenceGeometry3D.LengthUnit.UnitName
			Select Case DimUnitName
				Case DimensionalUnitName.Inch
					Return 1
				Case DimensionalUnitName.Foot
					Return 3
				Case DimensionalUnitName.Millimetre
					Return 0
				Case DimensionalUnitName.Centimetre
					Return 1
				Case DimensionalUnitName.Decimeter
					Return 2
				Case DimensionalUnitName.Metre
					Return 3
				Case Else
					Return 3
			End Select
		End Function

		''' <summary>
		''' Computes the axis-aligned bounding box and a hash code from rounded vertex coordinates.
		''' Rounding to decimals first means coordinates that differ only in noise below that
		''' precision give the same box and hash. Returns False when the model rejects the box, and
		''' then AABB is left as passed in.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function getAABBAndHashcode(model As Model, decimals As Integer, ByRef verticies() As Double, numberOfVertices As Long, ByRef AABB() As Double, ByRef hashcode As Long, _loadNormals As Boolean) As Boolean
			Dim xMin As Double, yMin As Double, zMin As Double, xMax As Double, yMax As Double, zMax As Double

			Dim numberOfVerticesWithCoords As Long
			Dim startOfVertex As Integer
			Dim one As Double, two As Double, three As Double

			startOfVertex = 0
			numberOfVerticesWithCoords = 0

			If _loadNormals Then
				' Each vertex takes 6 doubles (x, y, z and a normal) when normals are loaded,
				' otherwise 3. Only the first three of each stride are read. For example, 4
				' vertices with normals means 24 doubles, read at 0, 6, 12 and 18.
				numberOfVerticesWithCoords = numberOfVertices * 6
			Else
				numberOfVerticesWithCoords = numberOfVertices * 3
			End If

			' With zero vertices the loop never runs, so the min and max values stay 0 and
			' hashcode keeps its incoming value. The bounding box check then decides the result.
			Do While startOfVertex < numberOfVerticesWithCoords

				' Round the coordinates of the vertex.
				one = System.Math.Round(verticies(startOfVertex), decimals)
				two = System.Math.Round(verticies(startOfVertex + 1), decimals)
				three = System.Math.Round(verticies(startOfVertex + 2), decimals)

				' Set the boundaries and the hashcode.
				If startOfVertex = 0 Then
					xMin = one
					yMin = two
					zMin = three
					xMax = one
					yMax = two
					zMax = three

					hashcode = one.GetHashCode() Xor two.GetHashCode() Xor three.GetHashCode()
				Else
					If xMin > one Then xMin = one
					If yMin > two Then yMin = two
					If zMin > three Then zMin = three

					If xMax < one Then xMax = one
					If yMax < two Then yMax = two
					If zMax < three Then zMax = three

					' In Visual Basic, + binds tighter than Xor, so this is (hashcode + hash of x)
					' Xor hash of y Xor hash of z. Regrouping it changes every stored hash.
					hashcode = hashcode + one.GetHashCode() Xor two.GetHashCode() Xor three.GetHashCode()
				End If

				' go to the next vertex
				If _loadNormals Then
					startOfVertex += 6
				Else
					startOfVertex += 3
				End If
			Loop

			' The rounded extremes are validated by the model before they are written out.
			If Not CheckDimensions(model, xMin, xMax, yMin, yMax, zMin, zMax) Then
				Return False
			End If

			' assign the aabbox coordinates
			AABB(0) = xMin
			AABB(1) = yMin
			AABB(2) = zMin
			AABB(3) = xMax
			AABB(4) = yMax
			AABB(5) = zMax

			Return True
		End Function
	End Class
End Namespace
