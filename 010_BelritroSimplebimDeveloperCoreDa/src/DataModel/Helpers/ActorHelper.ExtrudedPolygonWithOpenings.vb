Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelMetadata
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Model
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports jalroNia.Core.Math

Namespace DataModel.Helpers
   Partial Public NotInheritable Class ActorHelper

#Region "Functions"

#Region "Geometrical calculation functions"

#Region "Geometry creators"



		''' <summary>
		''' Creates the extruded polygon with openings in an ODA database. The outermost boundary of the extruded volume is the given polygon and the
		''' given openings define the opening boundaries that must be subtracted from the volume in the direction opposite to the extrusion direction.
		''' </summary>
		''' <param name="owlModel">The ODDB database the JalroNia.Core.Math.sbDouble3 list is derived from. This owlmodel is needed
		''' to create geometries.</param>
		''' <param name="geometryName">Contains the name for the created geometry.</param>
		''' <param name="loadNormals">true if the Decimator should load the normal vectors of the solid to accelerate pick operations.</param>
		''' <param name="extrudeLength">Length of the extrusion.</param>
		''' <param name="points">List containing the points of the extruded polygon.</param>
		''' <param name="openingPoints">Array containing the coordinates of points that define the opening boundarys. Boundaries should be closed.</param>
		''' <param name="openingSizes">Size of each boundary in number of points.</param>
		''' <param name="calculateVolume">True in case we need to calculate the volume of the solid (this is expensive in time!)</param>
		''' <param name="calculateArea">True in case we need to calculate the area(s) of the solid.</param>
		''' <param name="volume">Volume of the object if the boolean was provided to the function as true.</param>
		''' <param name="area">Area of the object that is stored in the database managed by the underlying geometry kernel.</param>
		''' <param name="instance">The geometry instance the sbActorGeometry instance points to.</param>
		''' <returns>True if sbGeometry created successfully.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function TryCreateExtrudedPolygonWithOpenings(
			owlModel As Int64,
			geometryName As String,
			loadNormals As Boolean,
			extrudeLength As Double,
			points As Double(),
			openingPoints As Double(),
			openingSizes As Int64(),
			calculateVolume As Boolean,
			calculateArea As Boolean,
			ByRef volume As Double,
			ByRef area As Double,
			ByRef instance As Long
		) As Boolean

			' This overload always extrudes along +Z. Use the other overload for any other
			' direction.
			Dim extrusionDirection As Double() = {0, 0, 1}
			Return TryCreateExtrudedPolygonWithOpenings(
				owlModel, geometryName, loadNormals, extrudeLength, extrusionDirection, points, openingPoints, openingSizes, calculateVolume, calculateArea,
				volume, area, instance
			)
		End Function

		''' <summary>
		''' Creates the extruded polygon with openings in an ODA database. The outermost boundary of the extruded volume is the given polygon and the
		''' given openings define the opening boundaries that must be subtracted from the volume in the direction opposite to the extrusion direction.
		''' </summary>
		''' <param name="owlModel">The ODDB database the JalroNia.Core.Math.sbDouble3 list is derived from. This owlmodel is needed
		''' to create geometries.</param>
		''' <param name="geometryName">Contains the name for the created geometry.</param>
		''' <param name="loadNormals">true if the Decimator should load the normal vectors of the solid to accelerate pick operations.</param>
		''' <param name="extrudeLength">Length of the extrusion.</param>
		''' <param name="extrusionDirection">Extrusion direction.</param>
		''' <param name="points">List containing the points of the extruded polygon.</param>
		''' <param name="openingPoints">Array containing the coordinates of points that define the opening boundarys. Boundaries should be closed.</param>
		''' <param name="openingSizes">Size of each boundary in number of points.</param>
		''' <param name="calculateVolume">True in case we need to calculate the volume of the solid (this is expensive in time!)</param>
		''' <param name="calculateArea">True in case we need to calculate the area(s) of the solid.</param>
		''' <param name="volume">Volume of the object if the boolean was provided to the function as true.</param>
		''' <param name="area">Area of the object that is stored in the database managed by the underlying geometry kernel.</param>
		''' <param name="instance">The geometry instance the sbActorGeometry instance points to.</param>
		''' <returns>True if sbGeometry created successfully.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function TryCreateExtrudedPolygonWithOpenings(
			owlModel As Int64,
			geometryName As String,
			loadNormals As Boolean,
			extrudeLength As Double,
			extrusionDirection As Double(),
			points As Double(),
			openingPoints As Double(),
			openingSizes As Int64(),
			calculateVolume As Boolean,
			calculateArea As Boolean,
			ByRef volume As Double,
			ByRef area As Double,
			ByRef instance As Long
		) As Boolean

			Dim success As Boolean
			Dim classGeometricRepresentation As Int64
			Dim extrudeLengthProperty As Int64
			Dim extrusionDirectionProperty As Int64
			Dim pointsProperty As Int64
			Dim openingProperty As Int64
			Dim openingSizesProperty As Int64
			Dim kernelGeometry As Int64

			' A zero model handle creates nothing and returns False, leaving instance, volume and
			' area unchanged.
			If owlModel <> 0 Then

				classGeometricRepresentation = GeometryKernel.GetClassByName(owlModel, "GeometricRepresentation")
				extrudeLengthProperty = GeometryKernel.GetPropertyByName(owlModel, "hasGeometricRepresentationExtrudeLength")
				extrusionDirectionProperty = GeometryKernel.GetPropertyByName(owlModel, "hasGeometricRepresentationExtrusionDirection")
				pointsProperty = GeometryKernel.GetPropertyByName(owlModel, "hasGeometricRepresentationPoints")
				openingProperty = GeometryKernel.GetPropertyByName(owlModel, "hasGeometricRepresentationOpeningPoints")
				openingSizesProperty = GeometryKernel.GetPropertyByName(owlModel, "hasGeometricRepresentationOpeningSize")

				kernelGeometry = GeometryKernel.CreateInstance(classGeometricRepresentation, If(geometryName, String.Empty))

				GeometryKernel.SetDataTypeProperty(kernelGeometry, extrudeLengthProperty, {extrudeLength}, 1)
				' Exactly three values are read as the direction, so extrusionDirection must hold
				' at least three elements.
				GeometryKernel.SetDataTypeProperty(kernelGeometry, extrusionDirectionProperty, extrusionDirection, 3)
				' The count passed is the element count of the array, not a number of points.
				GeometryKernel.SetDataTypeProperty(kernelGeometry, pointsProperty, points, points.Length)

				' Openings are written only when both arrays are given. If either one is Nothing,
				' the solid is created without any opening.
				If Not openingPoints Is Nothing AndAlso Not openingSizes Is Nothing Then
					GeometryKernel.SetDataTypeProperty(kernelGeometry, openingProperty, openingPoints, openingPoints.Length)
					GeometryKernel.SetDataTypeProperty(kernelGeometry, openingSizesProperty, openingSizes, openingSizes.Length)
				End If

				' Volume and area are assigned only when their flag is True. Otherwise the
				' caller's ByRef values come back unchanged.
				If calculateVolume Then volume = GeometryKernel.GetVolume(kernelGeometry, IntPtr.Zero, IntPtr.Zero)
				If calculateArea Then area = GeometryKernel.GetArea(kernelGeometry, IntPtr.Zero, IntPtr.Zero)

				' instance is assigned only when the kernel returned a non-zero handle. On failure
				' it keeps the value the caller passed in.
				If kernelGeometry <> 0 Then
					instance = kernelGeometry
					success = True
				Else
					success = False
				End If

			Else
				success = False
			End If

			Return success
		End Function
#End Region

#Region "AABB"

		''' <summary>
		''' Returns an AXIS ALIGNED BOUNDING BOX that bounds all the points of the reference space (can be view).
		''' </summary>
		''' <param name="modelView">The modelView HAVING the reference space.</param>
		''' <returns>The AXIS ALIGNED BOUNDING BOX bounding all the points of the reference space.</returns>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Public Shared Function GetModelAABB(ByVal modelView As ModelView) As AxisAlignedBoundingBox

			Dim maxX As Double
			Dim maxY As Double
			Dim maxZ As Double
			Dim minX As Double
			Dim minY As Double
			Dim minZ As Double
			' first lets the first valid box set all six bounds. Without it the zero defaults
			' would win whenever every box lies on one side of the origin; for example, boxes with
			' X in [5, 8] would give minX = 0.
			Dim first As Boolean = True

			For Each currentActor3D As Actor3DKey In modelView.Actor3DKeys

				Dim actorInstance As Actor3D = Nothing
				actorInstance = modelView.Actor3D(currentActor3D)

				If actorInstance IsNot Nothing Then

					Dim actorAABB As AxisAlignedBoundingBox = Nothing
					actorAABB = actorInstance.AABB

					' Actors without a box value are skipped, so they neither set nor widen the
					' bounds.
					If actorAABB.HasValue Then

						If first Then
							first = False
							maxX = actorAABB.XMax
							maxY = actorAABB.YMax
							maxZ = actorAABB.ZMax
							minX = actorAABB.XMin
							minY = actorAABB.YMin
							minZ = actorAABB.ZMin
						Else

							If maxX < actorAABB.XMax Then maxX = actorAABB.XMax
							If maxY < actorAABB.YMax Then maxY = actorAABB.YMax
							If maxZ < actorAABB.ZMax Then maxZ = actorAABB.ZMax

							If minX > actorAABB.XMin Then minX = actorAABB.XMin
							If minY > actorAABB.YMin Then minY = actorAABB.YMin
							If minZ > actorAABB.ZMin Then minZ = actorAABB.ZMin
						End If

					End If

				End If

			Next

			' 2D actors widen the same running bounds as the 3D actors, so the result covers both
			' kinds. Swapping the two loops would not change the result.
			For Each currentActor2D As Actor2DKey In modelView.Actor2DKeys

				Dim actorInstance As Actor2D = Nothing
				actorInstance = modelView.Actor2D(currentActor2D)

				If actorInstance IsNot Nothing Then

					Dim actorAABB As AxisAlignedBoundingBox = Nothing
					actorAABB = actorInstance.AABB

					If actorAABB.HasValue Then

						If first Then
							first = False
							maxX = actorAABB.XMax
							maxY = actorAABB.YMax
							maxZ = actorAABB.ZMax
							minX = actorAABB.XMin
							minY = actorAABB.YMin
							minZ = actorAABB.ZMin
						Else

							If maxX < actorAABB.XMax Then maxX = actorAABB.XMax
							If maxY < actorAABB.YMax Then maxY = actorAABB.YMax
							If maxZ < actorAABB.ZMax Then maxZ = actorAABB.ZMax

							If minX > actorAABB.XMin Then minX = actorAABB.XMin
							If minY > actorAABB.YMin Then minY = actorAABB.YMin
							If minZ > actorAABB.ZMin Then minZ = actorAABB.ZMin
						End If

					End If

				End If

			Next

			' If no actor has a box value, first stays True and all six bounds keep their default
			' 0, so the result is a box collapsed onto the origin rather than an empty box.
			Return New AxisAlignedBoundingBox(minX, minY, minZ, maxX, maxY, maxZ)

		End Function
#End Region

#End Region

#End Region

	End Class

End Namespace
