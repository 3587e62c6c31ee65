Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry


Namespace DataModel.Helpers

	Partial Public NotInheritable Class ActorHelper

#Region "Algoritmus pro určení průniku dvou objektů"

		' Kontroluje, zda existuje prostorový průnik mezi dvěma instancemi.
		' Při pozitivní kontrole je získaná geometrie průniku:
		' isFirstItemLarger – určuje, zda má první instance větší objem
		' numberOfVertices - počet vrcholů výstupní geometrie
		' numberOfIndices - počet indexů výstupní geometrie
		' instanceVertices – pole obsahující vertex buffer výstupní geometrie průniku
		' instanceIndices - pole obsahující index buffer výstupní geometrie průniku
		' differenceVolumeInRefGeomUnits – objem průniku
		' spatialRelation určuje, o jaké vzájemné postavení instancí se jedná.

		Public Shared Function TryFindOverlap(ByVal owlModel As Int64, ByVal firstItem As Int64, ByVal secondItem As Int64, ByVal volumeToleranceInRefGeomUnits As Double, ByVal loadNormals As Boolean, ByVal useFaces As Boolean, ByVal geometryName As String, ByVal getGeometry As Boolean, ByRef isFirstItemLarger As Boolean, ByRef numberOfIndices As Integer, ByRef numberOfVertices As Integer, ByRef numberOfFaces As Integer, ByRef instanceVertices() As Double, ByRef instanceIndices() As Integer, ByRef faceIndices() As Integer, ByRef differenceVolumeInRefGeomUnits As Double, ByRef spatialRelation As SpatialRelationship) As Boolean
			'Dále následuje blok deklarace proměnných potřebných pro výpočet
			Dim overlaps As Boolean = False
			Dim overlapBody As Int64 = 0
			Dim instanceClassID As Int64
			Dim firstItemProperty As Int64
			Dim secondItemProperty As Int64
			Dim instancesSelectionProperty As Int64
			Dim firstItemArray() As Int64
			Dim secondItemArray() As Int64
			Dim firstItemVolume As Double
			Dim secondItemVolume As Double
			Dim thirdItemVolume As Double
			Dim firstItemControl As Int64
			Dim secondItemControl As Int64

			' Zero handles return before any output is written, so spatialRelation and the other
			' ByRef values keep what the caller passed in.
			If owlModel = 0 Then
				Return False
			End If
			If firstItem = 0 Then
				Return False
			End If
			If secondItem = 0 Then
				Return False
			End If

			Try
				'Dosavadní vstupy jsou přepsány proměnými s příznačnějšími názvy
				firstItemControl = firstItem
				secondItemControl = secondItem
				' Získá Class pro tvorbu nové instance pro průnik
				instanceClassID = GeometryKernel.GetClassByName(owlModel, GetString(42196))
				' Získá vlastnost informující o první instanci průniku
				firstItemProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42232))
				' Získá vlastnost informující o druhé instanci průniku
				secondItemProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42258))
				' Získá třetí vlastnost instance průniku
				instancesSelectionProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42286))
				' Vytvoří instanci pro průnik
				overlapBody = GeometryKernel.CreateInstance(instanceClassID, String.Empty)
				'Vstupní instance jsou vloženy do jednoprvkových polí
				ReDim firstItemArray(0)
				firstItemArray(0) = firstItemControl
				ReDim secondItemArray(0)
				secondItemArray(0) = secondItemControl
				firstItemVolume = 0
				secondItemVolume = 0
				thirdItemVolume = 0
				'Počítá se objem první instance
				firstItemVolume = GeometryKernel.GetVolume(firstItemControl, IntPtr.Zero, IntPtr.Zero)
				'Počítá se objem druhé instance
				secondItemVolume = GeometryKernel.GetVolume(secondItemControl, IntPtr.Zero, IntPtr.Zero)
				'Rozhoduje, která z instancí má větší objem
				If firstItemVolume > secondItemVolume Then
					isFirstItemLarger = True
					' Nastavuje se první instance jako první vlastnost průniku
					GeometryKernel.SetObjectTypeProperty(overlapBody, firstItemProperty, firstItemArray, 1)
					'Nastavuje se druhá instance jako druhá vlastnost průniku
					GeometryKernel.SetObjectTypeProperty(overlapBody, secondItemProperty, secondItemArray, 1)
					' The same selection value is written in both branches; only the order of the
					' two object properties differs, with the larger volume always first.
					GeometryKernel.SetDataTypeProperty(overlapBody, instancesSelectionProperty, CObj(3L), 1)
					' Počítá se objem průniku
					differenceVolumeInRefGeomUnits = GeometryKernel.GetVolume(overlapBody, IntPtr.Zero, IntPtr.Zero)
					' Průnik existuje, pokud se jeho objem v rámci tolerance neliší od nuly
					If Not AreEqual(differenceVolumeInRefGeomUnits, 0, volumeToleranceInRefGeomUnits) Then
						overlaps = True
						' Shodné objemy obou instancí znamenají duplikát
						If AreEqual(firstItemVolume, secondItemVolume, volumeToleranceInRefGeomUnits) Then
							spatialRelation = SpatialRelationship.Duplicate
						' Pokud je objem průniku roven objemu menší instance, leží menší instance uvnitř
						ElseIf AreEqual(differenceVolumeInRefGeomUnits, secondItemVolume, volumeToleranceInRefGeomUnits) Then
							spatialRelation = SpatialRelationship.Inside
						Else
							spatialRelation = SpatialRelationship.Overlapping
						End If
					End If
				Else
					isFirstItemLarger = False
					' Nastavuje se druhá instance jako první vlastnost průniku
					GeometryKernel.SetObjectTypeProperty(overlapBody, firstItemProperty, secondItemArray, 1)
					'Nastavuje se první instance jako druhá vlastnost průniku
					GeometryKernel.SetObjectTypeProperty(overlapBody, secondItemProperty, firstItemArray, 1)
					GeometryKernel.SetDataTypeProperty(overlapBody, instancesSelectionProperty, CObj(3L), 1)
					' Počítá se objem průniku
					differenceVolumeInRefGeomUnits = GeometryKernel.GetVolume(overlapBody, IntPtr.Zero, IntPtr.Zero)
					' Průnik existuje, pokud se jeho objem v rámci tolerance neliší od nuly
					If Not AreEqual(differenceVolumeInRefGeomUnits, 0, volumeToleranceInRefGeomUnits) Then
						overlaps = True
						' Shodné objemy obou instancí znamenají duplikát
						If AreEqual(firstItemVolume, secondItemVolume, volumeToleranceInRefGeomUnits) Then
							spatialRelation = SpatialRelationship.Duplicate
						ElseIf AreEqual(differenceVolumeInRefGeomUnits, firstItemVolume, volumeToleranceInRefGeomUnits) Then
							spatialRelation = SpatialRelationship.Inside
						Else
							spatialRelation = SpatialRelationship.Overlapping
						End If
					End If
				End If

				'Získá se geometrie průniku
				If overlaps Then
					' Without getGeometry, only the relation, the volume and isFirstItemLarger are
					' produced.
					If getGeometry Then
						If useFaces Then
							Dim numberOfIndicesFromGet As Integer = 0
							Dim numberOfVerticesFromGet As Integer = 0
							Dim numberOfFacesFromGet As Integer = 0
							Dim vertexLength As Integer = 0
							If loadNormals Then
								vertexLength = 6
							Else
								vertexLength = 3
							End If
							' This path only reports counts; instanceVertices and instanceIndices
							' are not filled here. If TryGetFaces fails, the counts keep their
							' incoming values.
							If TryGetFaces(overlapBody, owlModel, True, numberOfIndicesFromGet, numberOfVerticesFromGet, numberOfFacesFromGet) Then
								numberOfVertices = numberOfVerticesFromGet
								numberOfIndices = numberOfIndicesFromGet
								numberOfFaces = numberOfFacesFromGet
							End If
						Else
							Dim numberOfVerticesFromGeometry As Int64 = 0
							Dim numberOfIndicesFromGeometry As Int64 = 0
							Dim numberOfFacesFromGeometry As Int64 = 0
							'Kalkuluje se instance
							GeometryKernel.CalculateInstance(overlapBody, numberOfVerticesFromGeometry, numberOfIndicesFromGeometry, numberOfFacesFromGeometry)
							' With no indices, the arrays and counts keep their incoming values.
							If numberOfIndicesFromGeometry <> 0 Then
								' Buffers hold six doubles per vertex and four integers per
								' reported index. Example: 8 vertices and 12 indices give 48
								' elements each. CInt or the multiplication throws on overflow,
								' which the Catch turns into no overlap.
								ReDim instanceVertices(CInt(numberOfVerticesFromGeometry) * 6 - 1)
								ReDim instanceIndices(CInt(numberOfIndicesFromGeometry) * 4 - 1)
								GeometryKernel.UpdateInstanceVertexBuffer(overlapBody, instanceVertices)
								GeometryKernel.UpdateInstanceIndexBuffer(overlapBody, instanceIndices)
								numberOfIndices = CInt(numberOfIndicesFromGeometry)
								numberOfVertices = CInt(numberOfVerticesFromGeometry)
							End If
						End If
					End If
				End If
			Catch ex As Exception
				'Errorhandling
				overlaps = False
			Finally
				' Runs on every path, including exceptions, so the temporary intersection body
				' never outlives the call. Geometry is copied into the output arrays before this
				' point, so nothing read afterwards depends on the body.
				GeometryKernel.RemoveInstance(overlapBody)
			End Try

			If overlaps Then
				Return True
			End If
			' Reached on every failure after the handle checks, including exceptions, so a failed
			' check always reports None.
			spatialRelation = SpatialRelationship.None
			Return False
		End Function

#End Region

#Region "CheckIntersection"

		' Kontroluje, zda je rozměr bounding boxu v hlavní ose směru menší než tolerance
		' - direction vektor směru
		' - box axis alligned bounding box
		' - tolerance double
		Private Function IsThinAlongMainAxis(ByVal direction As Vector3, ByVal box As AxisAlignedBoundingBox, ByVal tolerance As Double) As Boolean
			' Z is chosen only when it is strictly the largest component. Otherwise X wins only
			' when strictly larger than Y, so direction (1, 1, 0) measures the Y extent.
			If System.Math.Abs(direction.Z) > System.Math.Abs(direction.X) AndAlso System.Math.Abs(direction.Z) > System.Math.Abs(direction.Y) Then
				Return box.ZMax - box.ZMin < tolerance
			ElseIf System.Math.Abs(direction.X) > System.Math.Abs(direction.Y) Then
				Return box.XMax - box.XMin < tolerance
			Else
				Return box.YMax - box.YMin < tolerance
			End If
		End Function

#End Region

#Region "Clipping Conditions"
		' Určuje, ve kterých osách jsou potřeba ořezové roviny
		' checkType ClippingPlanesCheckType
		' box axis allingned bounding box
		' tolerance double
		' clipX bool
		' clipY bool
		' clipZ bool

#End Region

#Region "Příkazy a metody pro Generátor obrazu"
		''' <summary>
		''' Measures only the X or Y extent, never Z. Ties between X and Y pick Y.
		''' </summary>
		Private Function GetSortAxisLength(ByVal box As AxisAlignedBoundingBox, ByVal direction As Vector3) As Double
			If System.Math.Abs(direction.X) > System.Math.Abs(direction.Y) Then

				Return box.XMax - box.XMin

			Else

				Return box.YMax - box.YMin

			End If
		End Function

#End Region

#Region "Stín"

		' Vytváří stín instance promítnutý na rovinu a vrací jeho stěny
		Public Shared Overloads Function TryCreateShadow(ByVal owlModel As Int64, ByVal firstItem As Int64, ByVal geometryName As String, ByVal includeNormalsToFaces As Boolean, ByVal useFaces As Boolean, ByVal plane As Plane, ByVal getGeometry As Boolean, ByVal frontSide As Boolean, ByRef faces As List(Of Face)) As Boolean
			Dim planeClass As Int64
			Dim shadowClass As Int64
			Dim directionClass As Int64
			Dim itemControl As Int64
			Dim planeInstance As Int64
			Dim shadowInstance As Int64
			Dim directionInstance As Int64
			Dim direction() As Double
			Dim directionArray() As Int64
			Dim itemArray() As Int64
			Dim planeArray() As Int64
			Dim normalXProperty As Int64
			Dim normalYProperty As Int64
			Dim normalZProperty As Int64
			Dim directionVectorProperty As Int64
			Dim distanceProperty As Int64
			Dim directionObjectProperty As Int64
			Dim itemObjectProperty As Int64
			Dim planeObjectProperty As Int64
			Dim sideProperty As Int64
			Dim firstUnusedProperty As Int64
			Dim secondUnusedProperty As Int64
			Dim numberOfIndices As Integer
			Dim numberOfVertices As Integer
			Dim numberOfFaces As Integer
			Dim resultFaces As List(Of Face)

			If owlModel = 0 Then
				Return False
			End If
			If firstItem = 0 Then
				Return False
			End If

			itemControl = firstItem
			' Získají se třídy pro tvorbu instancí
			shadowClass = GeometryKernel.GetClassByName(owlModel, GetString(42298))
			planeClass = GeometryKernel.GetClassByName(owlModel, GetString(42314))
			directionClass = GeometryKernel.GetClassByName(owlModel, GetString(42328))
			' Získají se vlastnosti
			directionVectorProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42346))
			directionObjectProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42372))
			firstUnusedProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42404))
			secondUnusedProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42428))
			sideProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42466))
			normalXProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42478))
			normalYProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42484))
			normalZProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42490))
			distanceProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42496))
			planeObjectProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42502))
			itemObjectProperty = GeometryKernel.GetPropertyByName(owlModel, GetString(42516))

			' Směr promítání je opačný k normále roviny
			ReDim direction(2)
			' Example: plane normal (0, 0, 1) projects along (0, 0, -1).
			direction(0) = -plane.Normal.Xn
			direction(1) = -plane.Normal.Yn
			direction(2) = -plane.Normal.Zn

			' Vytvoří se instance
			planeInstance = GeometryKernel.CreateInstance(planeClass, String.Empty)
			shadowInstance = GeometryKernel.CreateInstance(shadowClass, String.Empty)
			directionInstance = GeometryKernel.CreateInstance(directionClass, String.Empty)

			Try

			' Nastaví se rovina
			GeometryKernel.SetDataTypeProperty(planeInstance, normalXProperty, CObj(plane.Normal.Xn), 1)
			GeometryKernel.SetDataTypeProperty(planeInstance, normalYProperty, CObj(plane.Normal.Yn), 1)
			GeometryKernel.SetDataTypeProperty(planeInstance, normalZProperty, CObj(plane.Normal.Zn), 1)
			GeometryKernel.SetDataTypeProperty(planeInstance, distanceProperty, CObj(plane.GetShortestDistanceToOrigin()), 1)
			' Nastaví se směr
			GeometryKernel.SetDataTypeProperty(directionInstance, directionVectorProperty, direction, 3)

			' Nastaví se strana stínu
			GeometryKernel.SetDataTypeProperty(shadowInstance, sideProperty, CObj(1L), 1)
			' The side is written once above and then overwritten here, so frontSide alone decides
			' the final value, 1 or 2.
			If frontSide Then
				GeometryKernel.SetDataTypeProperty(shadowInstance, sideProperty, CObj(1L), 1)
			Else
				GeometryKernel.SetDataTypeProperty(shadowInstance, sideProperty, CObj(2L), 1)
			End If

			' Object properties take arrays of instance handles, so each referenced instance is
			' wrapped in a one-element array with count 1.
			ReDim planeArray(0)
			planeArray(0) = planeInstance
			ReDim itemArray(0)
			itemArray(0) = itemControl
			ReDim directionArray(0)
			directionArray(0) = directionInstance
			GeometryKernel.SetObjectTypeProperty(shadowInstance, planeObjectProperty, planeArray, 1)
			GeometryKernel.SetObjectTypeProperty(shadowInstance, itemObjectProperty, itemArray, 1)
			GeometryKernel.SetObjectTypeProperty(shadowInstance, directionObjectProperty, directionArray, 1)

			' Získá se geometrie stínu
			numberOfIndices = 0
			numberOfVertices = 0
			numberOfFaces = 0
			If Not TryGetFaces(shadowInstance, owlModel, True, numberOfIndices, numberOfVertices, numberOfFaces) Then
				Return False
			End If

			resultFaces = Nothing
			resultFaces = CreateFacesFromGeometryArrays(numberOfFaces, includeNormalsToFaces, False)
			If resultFaces Is Nothing Then
				Return False
			End If
			' An empty face list counts as failure; faces is only assigned when at least one face
			' exists.
			If resultFaces.Count <= 0 Then
				Return False
			End If

			faces = resultFaces
			Return True
			Finally
				GeometryKernel.RemoveInstance(shadowInstance)
				GeometryKernel.RemoveInstance(planeInstance)
				GeometryKernel.RemoveInstance(directionInstance)
			End Try
		End Function

		Public Shared Overloads Function TryCreateShadow(ByVal owlModel As Int64, ByVal instances() As Int64, ByVal geometryName As String, ByVal useFaces As Boolean, ByVal plane As Plane, ByVal getGeometry As Boolean, ByVal frontSide As Boolean, ByRef faces As List(Of Face)) As Boolean
			Return TryCreateShadow(owlModel, instances, geometryName, useFaces, False, plane, getGeometry, frontSide, faces)
		End Function

#End Region

	End Class

End Namespace
