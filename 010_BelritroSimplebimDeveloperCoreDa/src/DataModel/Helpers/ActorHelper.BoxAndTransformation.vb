' Creates and queries geometry-kernel instances: a box, a transformation that wraps a matrix and a
' geometry, box dimensions, volume and area, instance removal, and a chain of plane clippings.
' Each method looks up class and property handles by name in the given owl model and then creates
' instances and sets their properties through GeometryKernel. A transformation is built as a
' matrix instance that holds twelve entries of a 16-element array, linked together with the
' wrapped geometry to a transformation instance. Clipping builds one plane and one clipped body
' for each input plane, and each body wraps the previous one, so the last body carries every
' clipping. All results are Long instance handles, and zero is treated as "no instance".
Imports Belritro.simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Foundation.Helpers.Revit
Imports Belritro.simplebim.Foundation.Math.Double
Imports Belritro.simplebim.Foundation.Helpers

Namespace DataModel.Helpers

Partial Public NotInheritable Class ActorHelper

#Region "BOX"

    ''' <summary>
    ''' Builds a Box instance with the given length, width and height. If a transformation array is
    ''' given, the box is wrapped in a transformation instance, and that wrapper is what comes back
    ''' through instance.
    ''' </summary>
    Public Shared Function TryCreateBox(owlModel As Long, useFaces As Boolean, geometryName As String, length As Double, width As Double, height As Double, transformation As Double(), ByRef instance As Long) As Boolean
        ' Get classes
        Dim boxClass, boxInstance, heightProperty, lengthProperty, widthProperty As Long

        ' A zero owl model returns False before anything is created, and instance keeps whatever
        ' value the caller passed in.
        If owlModel = 0 Then Return False

        ' -----------------------------
        boxClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation.Box)
        ' Property handles are looked up by name on every call rather than cached, so they always
        ' belong to the owl model passed in.
        heightProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.Height)
        lengthProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.Length)
        widthProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.Width)

        ' create instance of Box
        boxInstance = GeometryKernel.CreateInstance(boxClass, String.Empty)

        ' The dimensions are stored on the box itself, so they sit on the same box whether or not
        ' it is later wrapped.
        GeometryKernel.SetDataTypeProperty(boxInstance, heightProperty, height, 1)
        GeometryKernel.SetDataTypeProperty(boxInstance, lengthProperty, length, 1)
        GeometryKernel.SetDataTypeProperty(boxInstance, widthProperty, width, 1)

        ' With no transformation the bare box is the result, and no transformation or matrix
        ' instances are created.
        If transformation Is Nothing Then
            instance = boxInstance
            Return True
        End If
        ' -----------------------------

        Dim transformationClass, boxTransformationClass, objectProperty, matrixProperty As Long
        Dim property11, property12, property13, property21, property22, property23, property31, property32, property33, property41, property42, property43 As Long
        Dim transformationInstance, boxTransformationInstance As Long
        Dim matrixValues, objectValues As Long()

        ' Two classes are used here: one for the wrapper that links a matrix to an object, and one
        ' for the matrix that holds the numbers.
        transformationClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation.Transformation)
        boxTransformationClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation._3DTranformations)
        objectProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.[Object])
        matrixProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.float3DTransformation)

        ' There are twelve element properties, named by row 1 to 4 and column 1 to 3; no property
        ' is looked up for a fourth column.
        property11 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._11)
        property12 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._12)
        property13 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._13)
        property21 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._21)
        property22 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._22)
        property23 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._23)
        property31 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._31)
        property32 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._32)
        property33 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._33)
        property41 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._41)
        property42 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._42)
        property43 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._43)

        transformationInstance = GeometryKernel.CreateInstance(transformationClass, String.Empty)
        boxTransformationInstance = GeometryKernel.CreateInstance(boxTransformationClass, String.Empty)

        ' The element in row r, column c is read from index 4*(r-1)+(c-1) of the array, so the
        ' array is treated as four groups of four. For example, _23 comes from index 6 and _42
        ' from index 13. Indices 3, 7, 11 and 15 are never read, and an array shorter than 15
        ' entries throws IndexOutOfRangeException partway through, after the instances have
        ' already been created.
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property11, transformation(0), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property12, transformation(1), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property13, transformation(2), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property21, transformation(4), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property22, transformation(5), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property23, transformation(6), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property31, transformation(8), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property32, transformation(9), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property33, transformation(10), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property41, transformation(12), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property42, transformation(13), 1)
        GeometryKernel.SetDataTypeProperty(boxTransformationInstance, property43, transformation(14), 1)

        ' SetObjectTypeProperty takes an array of instance handles, so each single link is wrapped
        ' in a one-element array.
        matrixValues = New Long(0) {}
        matrixValues(0) = boxTransformationInstance

        objectValues = New Long(0) {}
        objectValues(0) = boxInstance

        ' The wrapper is linked to the matrix first and then to the box. After that, the box can
        ' only be reached from the result through the object property.
        GeometryKernel.SetObjectTypeProperty(transformationInstance, matrixProperty, matrixValues, 1)
        GeometryKernel.SetObjectTypeProperty(transformationInstance, objectProperty, objectValues, 1)

        ' The caller receives the wrapper, not the box; the box handle itself is not returned in
        ' this case.
        instance = transformationInstance

        Return True

    End Function


    ''' <summary>
    ''' Applies the same matrix wrapping to any existing geometry instance. Both the wrapper and the
    ''' matrix handles are returned, so the caller can later change or remove the matrix separately
    ''' from the wrapper.
    ''' </summary>
    Public Shared Function TryCreateTransformationInstance(owlModel As Long, geometryInstance As Long, transformation As Double(), ByRef transformationInstance As Long, ByRef matrixInstance As Long) As Boolean
        ' transformation class
        Dim transformationClass, matrixClass, objectProperty, matrixProperty As Long
        Dim property11, property12, property13, property21, property22, property23, property31, property32, property33, property41, property42, property43 As Long
        Dim newTransformationInstance, newMatrixInstance As Long
        Dim matrixValues, objectValues As Long()

        If owlModel = 0 Then Return False
        ' A zero geometry or a Nothing transformation returns False before any instance is
        ' created, and both ByRef outputs are left unchanged.
        If geometryInstance <> 0 AndAlso transformation IsNot Nothing Then
            ' -----------------------------

            transformationClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation.Transformation)
            matrixClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation._3DTranformations)
            objectProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.[Object])
            matrixProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.float3DTransformation)

            property11 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._11)
            property12 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._12)
            property13 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._13)
            property21 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._21)
            property22 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._22)
            property23 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._23)
            property31 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._31)
            property32 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._32)
            property33 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._33)
            property41 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._41)
            property42 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._42)
            property43 = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation._43)

            newTransformationInstance = GeometryKernel.CreateInstance(transformationClass, String.Empty)
            newMatrixInstance = GeometryKernel.CreateInstance(matrixClass, String.Empty)

            ' This uses the same mapping as TryCreateBox: row r, column c comes from index
            ' 4*(r-1)+(c-1), and indices 3, 7, 11 and 15 are skipped, so the array needs at least
            ' 15 entries.
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property11, transformation(0), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property12, transformation(1), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property13, transformation(2), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property21, transformation(4), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property22, transformation(5), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property23, transformation(6), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property31, transformation(8), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property32, transformation(9), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property33, transformation(10), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property41, transformation(12), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property42, transformation(13), 1)
            GeometryKernel.SetDataTypeProperty(newMatrixInstance, property43, transformation(14), 1)

            matrixValues = New Long(0) {}
            matrixValues(0) = newMatrixInstance

            objectValues = New Long(0) {}
            objectValues(0) = geometryInstance

            ' The matrix link is set before the object link, in the same order as TryCreateBox.
            GeometryKernel.SetObjectTypeProperty(newTransformationInstance, matrixProperty, matrixValues, 1)
            GeometryKernel.SetObjectTypeProperty(newTransformationInstance, objectProperty, objectValues, 1)

        Else
            Return False
        End If

        ' The outputs are assigned only on the success path, because the Else branch has already
        ' returned.
        transformationInstance = newTransformationInstance
        matrixInstance = newMatrixInstance

        Return True

    End Function

    ''' <summary>
    ''' Calculates value of length, width and height vars which  are the dimensions of tie Belt geometry instance
    ''' </summary>
    ''' <param name="instance">Instance which geometrical dimensions we want to get</param>
    ''' <param name="length">Length of geometry instance</param>
    ''' <param name="width">Width of geometry instance</param>
    ''' <param name="height">Height of geometry instance</param>
    Public Shared Function TryCalculateLengthWidthHeight(instance As Long, ByRef length As Double, ByRef width As Double, ByRef height As Double) As Boolean

        ' The Long is converted to Boolean, so any nonzero handle counts as present, and zero
        ' returns False with the outputs unchanged. Each of the three reads finds the owl model
        ' again from the instance. Pass the box itself rather than the transformation wrapper that
        ' TryCreateBox may return, because the dimensions are set on the box.
        If instance Then
            length = GeometryKernel.GetDataTypeValue(instance, GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.Length))
            width = GeometryKernel.GetDataTypeValue(instance, GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.Width))
            height = GeometryKernel.GetDataTypeValue(instance, GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.Height))

            Return True
        End If

        Return False

    End Function

#End Region


    ''' <summary>
    ''' Removes instance from database
    ''' </summary>
    ''' <param name="instance">Instance which we want to remove from database</param>
    Public Shared Sub RemoveInstance(instance As Long)

        ' The handle is forwarded unchanged, with no zero check, unlike the Try methods in this
        ' class.
        GeometryKernel.RemoveInstance(instance)

    End Sub

    ''' <summary>
    ''' Gets the volume and area geometrical parameters of geometry instance
    ''' </summary>
    ''' <param name="instance">Object instance</param>
    ''' <param name="volume">Object volume</param>
    ''' <param name="area">Object area</param>
    Public Shared Function TryGetVolumeAndArea(owlModel As Long, instance As Long, ByRef volume As Double, ByRef area As Double) As Boolean

        ' The owl model is only tested for nonzero here and is not passed to the kernel calls.
        ' Volume and area are computed from the instance alone, with IntPtr.Zero given for the two
        ' extra arguments.
        If owlModel Then

            If instance Then
                'volume
                volume = GeometryKernel.GetVolume(instance, IntPtr.Zero, IntPtr.Zero)

                'area
                area = GeometryKernel.GetArea(instance, IntPtr.Zero, IntPtr.Zero)

                Return True
            End If

            ' A zero instance returns False, as does a zero owl model below; in both cases volume
            ' and area keep their incoming values.
            Return False

        End If
        Return False
    End Function

    ''' <summary>
    ''' Clipps geometry with other geometry instance
    ''' </summary>
    ''' <param name="owlModel">Owl Model of the project</param>
    ''' <param name="instance">Geometry instance </param>
    ''' <param name="planes">List of planes which we will clipp geometry with</param>
    ''' <param name="clippingInstancesList">List of clipping operations instances which all were applied on geometry </param>
    ''' <param name="planeInstancesList">List of plane instances </param>
    Public Shared Function TryClippingOperations(owlModel As Long,
                                                 instance As Long,
                                                 planes As List(Of Plane3D),
                                                 ByRef clippingInstancesList As List(Of Long),
                                                 ByRef planeInstancesList As List(Of Long),
                                                 ByRef mainClippingInstance As Long
                                                 ) As Boolean

        ' A zero model or instance fails before any plane or body is created, and all three ByRef
        ' outputs stay untouched.
        If owlModel = 0 OrElse instance = 0 Then
            Return False
        End If

        Dim geometry As Long
        geometry = instance

        Dim clippedBodyClass As Long
        ' The class and property handles are looked up once, before the loop, and are reused for
        ' every plane.
        clippedBodyClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation.ClippedBoundaryBody)

        Dim planeClass As Long
        planeClass = GeometryKernel.GetClassByName(owlModel, GeometryRepresentation.planes)

        ' plane properties
        Dim planeVectorXProperty As Long
        Dim planeVectorYProperty As Long
        Dim planeVectorZProperty As Long
        Dim planeDProperty As Long

        Dim appliedClippingInstance As Long
        Dim clippingInstance As Boolean

        Dim isPlane As Boolean

        ' clipp object properties
        Dim nextPlaneProperty As Long
        Dim boundedBodyProperty As Long

        planeVectorXProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.planeVectorX)
        planeVectorYProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.planeVectorY)
        planeVectorZProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.planeVectorZ)
        planeDProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.planeConst)

        ' Each clipped body gets its plane through the property named PlanePrev, held in
        ' nextPlaneProperty, and gets the body it clips through BoundedBrepBody.
        nextPlaneProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.PlanePrev)
        boundedBodyProperty = GeometryKernel.GetPropertyByName(owlModel, GeometryRepresentation.BoundedBrepBody)

        ' clipping operations
        isPlane = True
        ' isPlane marks the first pass through the loop, and appliedClippingInstance holds the
        ' most recent clipped body, which starts at zero.
        appliedClippingInstance = 0
        clippingInstance = False

        Dim planeInstancesListLocal As New List(Of Long)
        Dim clippingInstancesListLocal As New List(Of Long)

        ' An empty planes list creates nothing and still returns True, with mainClippingInstance
        ' set to 0 and both lists empty. A Nothing list throws when the loop starts.
        For Each plane As Plane3D In planes
            Dim planeInstance As Long
            Dim planeValueD As Double
            Dim clippedBodyInstance As Long
            Dim values As Long()
            Dim bodyValues As Long()

            values = New Long(1) {}
            With plane.PlaneVector
                Dim planePoint As Vector3 = plane.PlanePoint
                ' D is the negated dot product of the plane normal and the plane point, so the
                ' stored plane satisfies n·x + D = 0. For example, a normal of (0,0,1) through the
                ' point (0,0,5) gives D = -5, which is the plane z = 5.
                planeValueD = -.mX * planePoint.mX - .mY * planePoint.mY - .mZ * planePoint.mZ
            End With

            ' create instance - HcPlane
            planeInstance = GeometryKernel.CreateInstance(planeClass, String.Empty)
            ' Every created plane is recorded in the list so the caller holds a handle to each
            ' one.
            planeInstancesListLocal.Add(planeInstance)
            ' set plane vector params
            GeometryKernel.SetDataTypeProperty(planeInstance, planeVectorXProperty, plane.PlaneVector.mX, 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeVectorYProperty, plane.PlaneVector.mY, 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeVectorZProperty, plane.PlaneVector.mZ, 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeDProperty, planeValueD, 1)

            values(0) = planeInstance

            ' create instance - HcClippedBoundaryBody
            clippedBodyInstance = GeometryKernel.CreateInstance(clippedBodyClass, String.Empty)
            ' Every clipped body is recorded as well, in creation order, so the last entry matches
            ' mainClippingInstance.
            clippingInstancesListLocal.Add(clippedBodyInstance)

            bodyValues = New Long(0) {}

            ' The first body clips the original geometry, and every later body clips the previous
            ' body. With three planes, body1 clips the instance with plane1, body2 clips body1
            ' with plane2, and body3 clips body2 with plane3.
            If isPlane Then
                bodyValues(0) = geometry
                GeometryKernel.SetObjectTypeProperty(clippedBodyInstance, boundedBodyProperty, bodyValues, 1)

                ' set next plane param
                GeometryKernel.SetObjectTypeProperty(clippedBodyInstance, nextPlaneProperty, values, 1)
                isPlane = False
            Else
                bodyValues(0) = appliedClippingInstance
                GeometryKernel.SetObjectTypeProperty(clippedBodyInstance, boundedBodyProperty, bodyValues, 1)

                ' set next plane
                GeometryKernel.SetObjectTypeProperty(clippedBodyInstance, nextPlaneProperty, values, 1)
            End If

            ' This carries the current body forward, so the next iteration wraps it rather than
            ' the original geometry.
            appliedClippingInstance = clippedBodyInstance

        Next


        ' The result is the last body in the chain, which applies every plane in list order.
        mainClippingInstance = appliedClippingInstance

        ' The caller's lists are replaced by new lists rather than appended to, so any entries
        ' they held before are no longer referenced through these parameters.
        planeInstancesList = planeInstancesListLocal
        clippingInstancesList = clippingInstancesListLocal

        Return True

    End Function

End Class
End Namespace
