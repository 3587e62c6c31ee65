Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel.Helpers
	Partial Public NotInheritable Class ActorHelper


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
				getAABBAndHashcode(model, decimals, vertices, numberGeoms, aabb, hashcode, includeNormalsToFaces)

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
