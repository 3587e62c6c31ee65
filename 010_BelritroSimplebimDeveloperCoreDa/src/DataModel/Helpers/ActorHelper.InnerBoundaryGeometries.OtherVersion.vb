Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelMetadata
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Model
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports jalroNia.Core.Math

' Members of ActorHelper.ExtrudedPolygonWithOpenings.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

		''' <summary>
		''' Creates a geometry for each inner boundary of the given face. The boundary points are transformed first if requested.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Private Shared Function CreateInnerBoundaryGeometries(
			owlModel As Int64,
			boundaryFace As Object,
			transformBoundaries As Boolean,
			closeBoundary As Boolean,
			loadNormals As Boolean
		) As Int64()

			Dim geometries As Int64()
			Dim index As Integer
			Dim boundaryPoints As Double()

			' The array is sized from the inner boundary count before the loop, so slot i holds
			' the geometry of the i-th enumerated boundary. A face with no inner boundaries yields
			' an empty array.
			geometries = New Int64(DirectCast(boundaryFace, Face).InnerBoundaries.Count - 1) {}
			index = 0

			For Each boundary As Double() In DirectCast(boundaryFace, Face).InnerBoundaries

				If transformBoundaries Then
					boundaryPoints = DirectCast(TransformBoundaryPoints(boundary, False, True, loadNormals), Double())
				Else
					' When transformBoundaries is False, the face's own boundary array goes
					' straight to the kernel call.
					boundaryPoints = boundary
				End If

				Dim geometry As Int64 = 0
				geometry = CreateBoundaryGeometry(owlModel, boundaryPoints, closeBoundary, loadNormals)
				geometries(index) = geometry
				index += 1
			Next

			Return geometries
		End Function

		''' <summary>
		''' Creates a closed geometry for each inner boundary of the given face.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)>
		Private Shared Function CreateClosedInnerBoundaryGeometries(
			owlModel As Int64,
			boundaryFace As Object,
			loadNormals As Boolean
		) As Int64()

			Dim geometries As Int64()
			Dim index As Integer

			geometries = New Int64(DirectCast(boundaryFace, Face).InnerBoundaries.Count - 1) {}
			index = 0

			For Each boundary As Double() In DirectCast(boundaryFace, Face).InnerBoundaries

				Dim geometry As Int64 = 0
				' Unlike CreateInnerBoundaryGeometries, boundaries here are never transformed and
				' are always created closed.
				geometry = CreateBoundaryGeometry(owlModel, boundary, True, loadNormals)
				geometries(index) = geometry
				index += 1
			Next

			Return geometries
		End Function

End Class
End Namespace
