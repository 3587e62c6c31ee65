' Reads IFC model instances through the IFC engine's SDAI calls and turns them into data cube
' geometry and row data. TryReadShell walks a shell's face aggregate, and each face's bound
' aggregate, handing every bound to TryReadFaceBound, which reads the loop's points into a
' FaceBound3D; a face or shell is built only when at least one child was read.
' CollectGeometryItems and CollectRepresentations walk an aggregate attribute of the given
' instance and pass each non-null member to ProcessGeometryElement or ImportRowElements. The
' cells, pendingCells, columnIndexes and identities dictionaries are passed by reference through
' every call, so all rows written during one import share them. Class names are compared
' case-insensitively with strings from the resource table.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex


Namespace CubeImport
Partial Friend Class ClassificationWriter

#Region "IFC - NEW"

	''' <summary>
	''' Returns True and sets shell only when the instance's class matches one of three shell class
	''' names and at least one face was read; otherwise shell is left untouched and False is
	''' returned. Faces of an unknown class are reported as warnings and skipped rather than failing
	''' the shell.
	''' </summary>
	Private Shared Function TryReadShell(ByRef shell As Shell3D?, ByVal instance As Long) As Boolean

		'cubify shell
		Dim classInfo As Long = 0L
		Dim className As String = String.Empty
		Dim face As Face3D? = Nothing
		Dim shellType As GeometryType

		'first: shell class => geometry type
		classInfo = 0L
		className = String.Empty
		classInfo = IfcEngine.engiGetInstanceClassInfo(instance)
		className = AnsiPointerToString(classInfo)

		' The class name decides the GeometryType handed to Shell3D; both sides are upper-cased,
		' so the match ignores case. An unrecognised class logs a warning with the class name and
		' fails the whole shell.
		If className.ToUpper = StringResources.StringResources.GetString(8978).ToUpper Then
			shellType = GeometryType.OpenShell
		ElseIf className.ToUpper = StringResources.StringResources.GetString(9020).ToUpper Then
			shellType = GeometryType.ClosedShell
		ElseIf className.ToUpper = StringResources.StringResources.GetString(9052).ToUpper Then
			shellType = GeometryType.ConnectedFaceSet
		Else
			Application.ReportWarning(StringResources.StringResources.GetString(9080) & className)
			Return False
		End If


		'second: shell => faces
		Dim faces As Long = 0L
		' A zero return from sdaiGetAttrBN means the face aggregate could not be read, so there is
		' nothing to build.
		If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(9210), IfcEngine.sdaiAGGR, faces) = 0L Then
			Return False
		End If

		'port face list
		Dim faceCount As Long = 0L
		Dim index As Long = 0L
		faceCount = IfcEngine.sdaiGetMemberCount(faces)

		' Capacity is the reported face count; faces that fail to read are dropped, so the final
		' list may be shorter.
		Dim faceDataCubeList As New List(Of Face3D)(CInt(faceCount))

		While index < faceCount

			'port current face
			Dim faceInstance As Long = 0L
			' face is reset on every member, so a face built for an earlier member is never added
			' twice; it is set only once the bounds below yield at least one FaceBound3D.
			face = Nothing
			IfcEngine.engiGetAggrElement(faces, index, IfcEngine.sdaiINSTANCE, faceInstance)

			'port face
			If faceInstance <> 0L Then

				'port face class info
				classInfo = 0L
				className = String.Empty
				classInfo = IfcEngine.engiGetInstanceClassInfo(faceInstance)
				className = AnsiPointerToString(classInfo)

				' Only one face class is read; any other class is reported through the warning in
				' the Else branch and contributes no face.
				If className.ToUpper = StringResources.StringResources.GetString(9230).ToUpper Then

					'port faceBoundsList
					Dim faceBoundsList As Long = 0L
					If IfcEngine.sdaiGetAttrBN(faceInstance, StringResources.StringResources.GetString(9248), IfcEngine.sdaiAGGR, faceBoundsList) <> 0L Then

						If faceBoundsList <> 0L Then

							Dim fboundCount As Long = 0L
							Dim b As Long = 0L
							fboundCount = IfcEngine.sdaiGetMemberCount(faceBoundsList)

							If fboundCount > 0L Then

								' Bounds are read in aggregate order; with fboundCount 3 where the
								' middle member is null or of an unmatched class, facebounds ends
								' with two entries and the face is still built.
								Dim facebounds As New List(Of FaceBound3D)(CInt(fboundCount))

								While b < fboundCount

									'port facebound
									Dim faceboundInstance As Long = 0L
									Dim facebound As FaceBound3D? = Nothing
									face = Nothing
									IfcEngine.engiGetAggrElement(faceBoundsList, b, IfcEngine.sdaiINSTANCE, faceboundInstance)

									If faceboundInstance <> 0L Then

										'port faceboundClass
										classInfo = 0L
										className = String.Empty
										classInfo = IfcEngine.engiGetInstanceClassInfo(faceboundInstance)
										className = AnsiPointerToString(classInfo)

										' The bound's class decides whether it is tagged FaceBound
										' or FaceOuterBound; bounds of any other class are skipped
										' without a warning, unlike unknown faces.
										If className.ToUpper = StringResources.StringResources.GetString(9264).ToUpper Then

											If TryReadFaceBound(facebound, faceboundInstance, GeometryType.FaceBound) Then

												facebounds.Add(CType(facebound, FaceBound3D))

											End If
										ElseIf className.ToUpper = StringResources.StringResources.GetString(9302).ToUpper Then

											If TryReadFaceBound(facebound, faceboundInstance, GeometryType.FaceOuterBound) Then

												facebounds.Add(CType(facebound, FaceBound3D))

											End If
										End If

									End If

									'incr
									b += 1L

								End While

								'port Facebound3D
								If facebounds IsNot Nothing AndAlso facebounds.Count > 0 Then

									face = New Face3D(facebounds)

								End If

							End If

						End If

					End If

				Else

					Application.ReportWarning(StringResources.StringResources.GetString(9330) & className)

				End If

			End If

			'port next member
			index += 1L

			' A face left as Nothing (null member, unknown class, or no usable bounds) is not
			' added; the index has already advanced, so the loop always moves on.
			If face.HasValue Then
				faceDataCubeList.Add(CType(face, Face3D))
			End If

		End While

		'create new shell
		If Not faceDataCubeList Is Nothing And faceDataCubeList.Count > 0 Then

			shell = New Shell3D(faceDataCubeList, shellType)

			Return True

		End If

		Return False

	End Function

	''' <summary>
	''' Sets bound and returns True only when the bound's loop has the supported class and at least
	''' one point with a readable coordinate list; every other path returns False and leaves bound
	''' unchanged.
	''' </summary>
	Private Shared Function TryReadFaceBound(ByRef bound As FaceBound3D?, ByVal instance As Long, ByVal boundType As GeometryType) As Boolean

		'port polygonalbound3d
		Dim inst As Long = instance
		' orientate stays True when the orientation attribute cannot be read.
		Dim orientate As Boolean = True
		Dim polygonal As String = String.Empty
		Dim polygon As Long = 0L
		Dim loops As List(Of Point3D) = Nothing


		'get orientation
		Dim orientatePtr As Long = 0L
		' The orientation is read as a Unicode string and compared with a resource string; any
		' other value, including an empty one, gives False.
		If IfcEngine.sdaiGetAttrBN(inst, StringResources.StringResources.GetString(9412), sdaiUNICODE, orientatePtr) <> 0L Then
			If UnicodePointerToString(orientatePtr) = StringResources.StringResources.GetString(9438) Then
				orientate = True
			Else
				orientate = False
			End If
		End If


		'get polygon
		Dim polygonalLoopsPtr As Long = 0L
		' Without the loop instance attribute the bound is rejected.
		If IfcEngine.sdaiGetAttrBN(inst, StringResources.StringResources.GetString(9448), IfcEngine.sdaiINSTANCE, polygon) = 0L Then
			Return False
		End If
		Dim polygonClass As Long = IfcEngine.engiGetInstanceClassInfo(polygon)
		polygonal = AnsiPointerToString(polygonClass)


		'test for polygonal loop
		Dim polygonPointCount As Long = 0L
		Dim index As Long = 0L
		' Only one loop class is supported; any other is reported with its class name.
		If polygonal.ToUpper = StringResources.StringResources.GetString(9462).ToUpper Then

			'port polygon point list
			If IfcEngine.sdaiGetAttrBN(polygon, StringResources.StringResources.GetString(9488), IfcEngine.sdaiAGGR, polygonalLoopsPtr) = 0L Then

				Return False

			Else

				polygonPointCount = 0L
				index = 0L
				polygonPointCount = IfcEngine.sdaiGetMemberCount(polygonalLoopsPtr)
				' A loop with no points is rejected here, before loops is allocated, so loops is
				' never Nothing in the point loop below.
				If polygonPointCount <= 0 Then
					Return False
				End If

				loops = New List(Of Point3D)(CInt(polygonPointCount))

			End If

			'port polygon points
			While index < polygonPointCount

				Dim pointPtr As Long = 0L
				Dim p As Point3D = Nothing

				'port current point
				IfcEngine.engiGetAggrElement(polygonalLoopsPtr, index, IfcEngine.sdaiINSTANCE, pointPtr)
				' A null point member jumps to the label, which skips the coordinate read but
				' still advances the index.
				If pointPtr = 0L Then
					GoTo NextIteration
				End If

				'port point
				Dim coords As Long = 0L
				Dim cCount As Long = 0L
				Dim x_coord As Double = 0.0
				Dim y_coord As Double = 0.0
				Dim z_coord As Double = 0.0

				' Points whose coordinate list cannot be read are dropped without a warning.
				If IfcEngine.sdaiGetAttrBN(pointPtr, StringResources.StringResources.GetString(9506), IfcEngine.sdaiAGGR, coords) <> 0L Then

					cCount = 0L
					cCount = IfcEngine.sdaiGetMemberCount(coords)

					'port x coordinate
					x_coord = 0.0
					y_coord = 0.0
					z_coord = 0.0
					' x and y are read from positions 0 and 1; z is read only when there are more
					' than two members, so a 2D point such as (1.5, 2.0) becomes (1.5, 2.0, 0).
					IfcEngine.engiGetAggrElement(coords, 0L, IfcEngine.sdaiREAL, x_coord)

					'port y coordinate
					IfcEngine.engiGetAggrElement(coords, 1L, IfcEngine.sdaiREAL, y_coord)

					'port z coordinate
					If cCount > 2L Then
						IfcEngine.engiGetAggrElement(coords, 2L, IfcEngine.sdaiREAL, z_coord)
					End If

					' Coordinates are narrowed from Double to Single and keep about seven
					' significant digits; for example 123456.789 is stored as 123456.78125.
					p = New Point3D(CType(x_coord, Single), CType(y_coord, Single), CType(z_coord, Single))

					'port points
					loops.Add(p)

				End If


NextIteration:          'port next point
				index += 1L


			End While

			'return 3dpoints
			If loops IsNot Nothing Then

				'create new polygonal loop - the bound3D
				If loops.Count > 0 Then

					' The caller's boundType and the orientation flag travel with the point list
					' into FaceBound3D.
					bound = New FaceBound3D(loops, orientate, boundType)
					Return True

				End If

			End If

		Else

			Application.ReportWarning(StringResources.StringResources.GetString(9532) & polygonal)
			' Returning Nothing from a Boolean function yields False, so an unsupported loop class
			' fails like the other paths.
			Return Nothing

		End If

		'return empty
		Return False

	End Function

	''' <summary>
	''' Reads an aggregate attribute of instance and runs ProcessGeometryElement on each non-null
	''' member, forwarding every flag and shared dictionary unchanged; if the attribute cannot be
	''' read, nothing is written.
	''' </summary>
	Friend Shared Sub CollectGeometryItems(ByVal instance As Long, ByVal row As DataCube.DataModel.Row,
								ByVal classification As DataCube.Identification.ClassificationBase,
								ByVal model As DataCube.DataModel.Model,
								ByVal importItems As Boolean, ByVal writeMetadata As Boolean, ByVal replaceExisting As Boolean,
								ByRef cells As Dictionary(Of ElementKey, CellSpec),
								ByRef pendingCells As Dictionary(Of ElementKey, CellSpec),
								ByRef columnIndexes As Dictionary(Of String, Integer),
								ByRef identities As Dictionary(Of String, DataCube.Identification.SemanticIdentity))


		'port products
		Dim index As Long = 0L
		Dim aggrProductInstances As Long
		Dim productCount As Long

		'get the aggregation of items
		aggrProductInstances = 0L
		If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(9614), IfcEngine.sdaiAGGR, aggrProductInstances) = 0L Then
			Exit Sub
		End If

		'get number of items (values in aggregation)
		productCount = 0L
		index = 0L
		productCount = IfcEngine.sdaiGetMemberCount(aggrProductInstances)

		'port products
		While index < productCount

			'port current product
			Dim product As Long = 0L
			IfcEngine.engiGetAggrElement(aggrProductInstances, index, IfcEngine.sdaiINSTANCE, product)

			'port product
			If product <> 0L Then

				ProcessGeometryElement(product, row, classification, model, importItems, writeMetadata, replaceExisting, cells, pendingCells, columnIndexes, identities)

			End If

			'incr
			index += 1L

		End While

	End Sub

	''' <summary>
	''' Dispatches on the instance's class: for one class the related source instance goes straight
	''' to ImportRowElements with the caller's importItems flag; for another the related product has
	''' its attributes written, each of its representations imported, and optionally its metadata
	''' written. Instances of any other class are ignored. productslist is shared by those calls for
	''' this one instance only.
	''' </summary>
	Private Shared Sub ProcessGeometryElement(ByVal instance As Long,
								 ByVal row As DataCube.DataModel.Row,
								 ByVal classification As DataCube.Identification.ClassificationBase,
								 ByVal model As DataCube.DataModel.Model,
								 ByVal importItems As Boolean, ByVal writeMetadata As Boolean, ByVal replaceExisting As Boolean, ByRef cells As Dictionary(Of ElementKey, CellSpec), ByRef pendingCells As Dictionary(Of ElementKey, CellSpec), ByRef columnIndexes As Dictionary(Of String, Integer), ByRef identities As Dictionary(Of String, DataCube.Identification.SemanticIdentity))


		'entity
		Dim product As Long
		Dim productclass As Long
		Dim productclassname As String
		Dim productslist As List(Of AttributeIdentity)

		'instantiate products list
		productclass = 0L
		productclassname = String.Empty
		productslist = New List(Of AttributeIdentity)

		'port
		productclass = 0L
		productclassname = String.Empty
		productclass = IfcEngine.engiGetInstanceClassInfo(instance)
		productclassname = AnsiPointerToString(productclass)


		If productclassname.ToUpper = StringResources.StringResources.GetString(9640).ToUpper Then

			'first cubify - related source
			Dim source As Long = 0L
			If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(9694), IfcEngine.sdaiINSTANCE, source) <> 0L Then

				ImportRowElements(source, row, classification, model, importItems, replaceExisting, productslist, cells, pendingCells, columnIndexes, identities)

			End If

		ElseIf productclassname.ToUpper = StringResources.StringResources.GetString(9750).ToUpper Then

			'second port related instance
			product = 0L
			productclass = 0L
			productclassname = String.Empty
			If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(9792), IfcEngine.sdaiINSTANCE, product) <> 0L Then

				' The product's own class name replaces the wrapper's here, so WriteRowAttributes
				' and WriteEntityMetadata receive the product's class.
				productclass = IfcEngine.engiGetInstanceClassInfo(product)
				productclassname = AnsiPointerToString(productclass)

				'cubify
				WriteRowAttributes(row, product, productclassname, classification, model, replaceExisting, productslist)

				'cubify product shape representation(s)
				Dim ucounter As Long = 0L
				Dim productrepr As Long = 0L
				Dim productreprcount As Long = 0L

				'port product representations
				If IfcEngine.sdaiGetAttrBN(product, StringResources.StringResources.GetString(9820), IfcEngine.sdaiAGGR, productrepr) <> 0L Then

					productreprcount = 0L
					ucounter = 0L
					productreprcount = IfcEngine.sdaiGetMemberCount(productrepr)

					While ucounter < productreprcount

						'port child instance - product representation
						Dim productrepr2 As Long = 0L
						IfcEngine.engiGetAggrElement(productrepr, ucounter, IfcEngine.sdaiINSTANCE, productrepr2)

						If productrepr2 <> 0L Then

							' Representations are imported with importItems set to True, whatever
							' the caller passed.
							ImportRowElements(productrepr2, row, classification, model, True, replaceExisting, productslist, cells, pendingCells, columnIndexes, identities)

						End If


						'incr
						ucounter += 1L

					End While

				End If

				' Metadata is written after all representations, and only when the related product
				' was read.
				If writeMetadata Then

					WriteEntityMetadata(product, productclassname, replaceExisting, model, productslist)

				End If

			End If

		End If

		' productslist is local to this call; clearing it releases its entries once this element
		' is finished.
		productslist.Clear()
		productslist = Nothing

	End Sub

	''' <summary>
	''' Works like CollectGeometryItems, but each member of the aggregate goes directly to
	''' ImportRowElements with importItems False, and a single propertylist is shared by all members
	''' of this instance rather than renewed for each.
	''' </summary>
	Friend Shared Sub CollectRepresentations(ByVal instance As Long, ByVal row As DataCube.DataModel.Row,
								ByVal classification As DataCube.Identification.ClassificationBase,
								ByVal model As DataCube.DataModel.Model,
								ByVal replaceExisting As Boolean,
								ByRef cells As Dictionary(Of ElementKey, CellSpec),
								ByRef pendingCells As Dictionary(Of ElementKey, CellSpec),
								ByRef columnIndexes As Dictionary(Of String, Integer),
								ByRef identities As Dictionary(Of String, DataCube.Identification.SemanticIdentity))


		'port products
		Dim index As Long = 0L
		Dim aggrProductInstances As Long
		Dim productCount As Long

		'relProperty list
		Dim propertylist As List(Of AttributeIdentity)

		'port related product
		propertylist = New List(Of AttributeIdentity)
		aggrProductInstances = 0L


		'port related element list
		If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(9854), IfcEngine.sdaiAGGR, aggrProductInstances) <> 0L Then

			'port product
			productCount = 0L
			index = 0L
			productCount = IfcEngine.sdaiGetMemberCount(aggrProductInstances)

			While index < productCount

				'port current instance
				Dim productInstance As Long = 0L
				IfcEngine.engiGetAggrElement(aggrProductInstances, index, IfcEngine.sdaiINSTANCE, productInstance)

				If productInstance <> 0L Then

					ImportRowElements(productInstance, row, classification, model, False, replaceExisting, propertylist, cells, pendingCells, columnIndexes, identities)

				End If

				'incr
				index += 1L

			End While

		End If

		propertylist.Clear()
		propertylist = Nothing

	End Sub
#End Region

End Class

End Namespace
