Imports Belritro.Simplebim.Developer.Core.Application.GeometryKernel
Imports Belritro.Simplebim.Developer.Core.Math.Double


Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper


        ''' <summary>
        ''' Returns True when the face normal dotted with the view direction, plus faceDistance, is
        ''' zero or positive. Dividing by the view length never changes the sign unless the length
        ''' is zero. Example: normal (0,0,1), view (0,0,2), faceDistance -1 gives 1 / 2 = 0.5, so
        ''' True.
        ''' </summary>
        Private Function IsFacingCamera(ByVal cameraViewDirection As Vector3, ByVal faceDistance As Double, ByVal faceNormal As Vector3) As Boolean
            Dim distance As Double = faceNormal.X * cameraViewDirection.X + faceNormal.Y * cameraViewDirection.Y + faceNormal.Z * cameraViewDirection.Z + faceDistance
            Dim length As Double = System.Math.Sqrt(cameraViewDirection.X * cameraViewDirection.X + cameraViewDirection.Y * cameraViewDirection.Y + cameraViewDirection.Z * cameraViewDirection.Z)
            ' Written as Not (< 0) so that a NaN result, such as 0 / 0 from a zero-length view
            ' direction, also counts as facing.
            If Not (distance / length < 0.0) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function TryCreateOwlModel(ByRef owlModel As Long) As Boolean
            owlModel = CreateModel(IntPtr.Zero)
            SetRegisterFaceInfo(owlModel, True)
            ' A zero handle from CreateModel means no model was created. The ByRef value is still
            ' set to that zero.
            If owlModel <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function TryCreateOwlModel(ByVal useFaces As Boolean, ByRef owlModel As Long) As Boolean
            owlModel = CreateModel(IntPtr.Zero)
            If useFaces Then
                SetRegisterFaceInfo(owlModel, True)
            Else
                SetRegisterFaceInfo(owlModel, True)
            End If
            If owlModel <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function TryCreateOwlModelWithConceptualFaces(ByRef owlModel As Long) As Boolean
            owlModel = CreateModel(IntPtr.Zero)
            SetRegisterFaceInfo(owlModel, True)
            If owlModel <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Sub CloseOwlModel(ByVal owlModel As Long)
            ' Buffers are cleared while the handle is still open. CloseModel comes last, and the
            ' handle must not be used after it.
            ClearedExternalBuffers(owlModel)
            CloseModel(owlModel)
        End Sub

        ''' <summary>
        ''' On success, instance is the box itself when transformation is Nothing. Otherwise it is
        ''' the wrapping instance that references the box. Returns False, leaving instance
        ''' unassigned, only when owlModel is zero.
        ''' </summary>
        Public Shared Function TryCreateBox(ByVal owlModel As Long, ByVal useFaces As Boolean, ByVal geometryName As String, ByVal length As Double, ByVal width As Double, ByVal height As Double, ByVal transformation As Double(), ByRef instance As Long) As Boolean
            If owlModel <> 0 Then
                Dim boxClass = GetClassByName(owlModel, "")
                Dim heightProperty = GetPropertyByName(owlModel, "")
                Dim lengthProperty = GetPropertyByName(owlModel, "")
                Dim widthProperty = GetPropertyByName(owlModel, "")

                Dim boxInstance As Long = CreateInstance(boxClass, String.Empty)

                ' The box dimensions are written as single values (count 1) before the box is
                ' returned or wrapped.
                SetDataTypeProperty(boxInstance, heightProperty, ToDataTypeValue(height), 1)
                SetDataTypeProperty(boxInstance, lengthProperty, ToDataTypeValue(length), 1)
                SetDataTypeProperty(boxInstance, widthProperty, ToDataTypeValue(width), 1)

                If transformation Is Nothing Then
                    instance = boxInstance
                    Return True
                End If

                ' Everything from here on runs only for a non-null transformation. The array needs
                ' at least 15 elements, because index 14 is read.
                Dim transformationClass = GetClassByName(owlModel, "PointSource")
                Dim matrixClass = GetClassByName(owlModel, "Light")
                Dim objectProperty = GetPropertyByName(owlModel, "Light_i")
                Dim matrixProperty = GetPropertyByName(owlModel, "isLightOn")
                Dim element0Property = GetPropertyByName(owlModel, "location")
                Dim element1Property = GetPropertyByName(owlModel, "bulbPower")
                Dim element2Property = GetPropertyByName(owlModel, "")
                Dim element4Property = GetPropertyByName(owlModel, "")
                Dim element5Property = GetPropertyByName(owlModel, "")
                Dim element6Property = GetPropertyByName(owlModel, "")
                Dim element8Property = GetPropertyByName(owlModel, "")
                Dim element9Property = GetPropertyByName(owlModel, "")
                Dim element10Property = GetPropertyByName(owlModel, "")
                Dim element12Property = GetPropertyByName(owlModel, "")
                Dim element13Property = GetPropertyByName(owlModel, "")
                Dim element14Property = GetPropertyByName(owlModel, "")

                Dim transformationInstance As Long = CreateInstance(transformationClass, String.Empty)

                Dim matrixInstance As Long = CreateInstance(matrixClass, String.Empty)

                ' Only indices 0-2, 4-6, 8-10 and 12-14 are copied. Indices 3, 7 and 11 are never
                ' read, and nothing past 14 is read.
                SetDataTypeProperty(matrixInstance, element0Property, ToDataTypeValue(transformation(0)), 1)
                SetDataTypeProperty(matrixInstance, element1Property, ToDataTypeValue(transformation(1)), 1)
                SetDataTypeProperty(matrixInstance, element2Property, ToDataTypeValue(transformation(2)), 1)
                SetDataTypeProperty(matrixInstance, element4Property, ToDataTypeValue(transformation(4)), 1)
                SetDataTypeProperty(matrixInstance, element5Property, ToDataTypeValue(transformation(5)), 1)
                SetDataTypeProperty(matrixInstance, element6Property, ToDataTypeValue(transformation(6)), 1)
                SetDataTypeProperty(matrixInstance, element8Property, ToDataTypeValue(transformation(8)), 1)
                SetDataTypeProperty(matrixInstance, element9Property, ToDataTypeValue(transformation(9)), 1)
                SetDataTypeProperty(matrixInstance, element10Property, ToDataTypeValue(transformation(10)), 1)
                SetDataTypeProperty(matrixInstance, element12Property, ToDataTypeValue(transformation(12)), 1)
                SetDataTypeProperty(matrixInstance, element13Property, ToDataTypeValue(transformation(13)), 1)
                SetDataTypeProperty(matrixInstance, element14Property, ToDataTypeValue(transformation(14)), 1)

                ' The matrix instance and the box are both linked to the wrapper as single object
                ' references.
                SetObjectTypeProperty(transformationInstance, matrixProperty, {matrixInstance}, 1)
                SetObjectTypeProperty(transformationInstance, objectProperty, {boxInstance}, 1)

                instance = transformationInstance
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Wraps an existing geometry instance without changing it. Both new handles are returned.
        ''' On False, which happens when any of owlModel, geometryInstance or transformation is zero
        ''' or Nothing, neither ByRef argument is assigned.
        ''' </summary>
        Public Shared Function TryCreateTransformationInstance(ByVal owlModel As Long, ByVal geometryInstance As Long, ByVal transformation As Double(), ByRef transformationInstance As Long, ByRef matrixInstance As Long) As Boolean
            If owlModel <> 0 AndAlso geometryInstance <> 0 AndAlso transformation IsNot Nothing Then
                Dim transformationClass = GetClassByName(owlModel, "PointSource")
                Dim matrixClass = GetClassByName(owlModel, "Light")
                Dim objectProperty = GetPropertyByName(owlModel, "Light_i")
                Dim matrixProperty = GetPropertyByName(owlModel, "isLightOn")
                Dim element0Property = GetPropertyByName(owlModel, "location")
                Dim element1Property = GetPropertyByName(owlModel, "bulbPower")
                Dim element2Property = GetPropertyByName(owlModel, "")
                Dim element4Property = GetPropertyByName(owlModel, "")
                Dim element5Property = GetPropertyByName(owlModel, "")
                Dim element6Property = GetPropertyByName(owlModel, "")
                Dim element8Property = GetPropertyByName(owlModel, "")
                Dim element9Property = GetPropertyByName(owlModel, "")
                Dim element10Property = GetPropertyByName(owlModel, "")
                Dim element12Property = GetPropertyByName(owlModel, "")
                Dim element13Property = GetPropertyByName(owlModel, "")
                Dim element14Property = GetPropertyByName(owlModel, "")

                Dim newTransformationInstance As Long = CreateInstance(transformationClass, String.Empty)

                Dim newMatrixInstance As Long = CreateInstance(matrixClass, String.Empty)

                ' Same element layout as in TryCreateBox: indices 3, 7 and 11 are skipped, and the
                ' array must reach index 14.
                SetDataTypeProperty(newMatrixInstance, element0Property, ToDataTypeValue(transformation(0)), 1)
                SetDataTypeProperty(newMatrixInstance, element1Property, ToDataTypeValue(transformation(1)), 1)
                SetDataTypeProperty(newMatrixInstance, element2Property, ToDataTypeValue(transformation(2)), 1)
                SetDataTypeProperty(newMatrixInstance, element4Property, ToDataTypeValue(transformation(4)), 1)
                SetDataTypeProperty(newMatrixInstance, element5Property, ToDataTypeValue(transformation(5)), 1)
                SetDataTypeProperty(newMatrixInstance, element6Property, ToDataTypeValue(transformation(6)), 1)
                SetDataTypeProperty(newMatrixInstance, element8Property, ToDataTypeValue(transformation(8)), 1)
                SetDataTypeProperty(newMatrixInstance, element9Property, ToDataTypeValue(transformation(9)), 1)
                SetDataTypeProperty(newMatrixInstance, element10Property, ToDataTypeValue(transformation(10)), 1)
                SetDataTypeProperty(newMatrixInstance, element12Property, ToDataTypeValue(transformation(12)), 1)
                SetDataTypeProperty(newMatrixInstance, element13Property, ToDataTypeValue(transformation(13)), 1)
                SetDataTypeProperty(newMatrixInstance, element14Property, ToDataTypeValue(transformation(14)), 1)

                SetObjectTypeProperty(newTransformationInstance, matrixProperty, {newMatrixInstance}, 1)
                ' geometryInstance is referenced, not copied, so removing it affects this wrapper.
                SetObjectTypeProperty(newTransformationInstance, objectProperty, {geometryInstance}, 1)

                transformationInstance = newTransformationInstance
                matrixInstance = newMatrixInstance
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Sub ClearInstanceBuffers(ByVal instance As Long)
            ClearedInstanceExternalBuffers(instance)
        End Sub

        Public Shared Sub RemoveInstance(ByVal instance As Long)
            RemoveInstanceExt(instance)
        End Sub

        Public Shared Function TryRemoveInstance(ByVal instance As Long) As Boolean
            ' True when RemoveInstanceExt returns zero or a negative value. Any positive result
            ' gives False.
            If RemoveInstanceExt(instance) <= 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Passes the kernel result through unchanged.
        ''' </summary>
        Public Shared Function RemoveInstancesRecursively(ByVal instance As Long) As Long
            Return RemoveInstanceRecursively(instance)
        End Function

        Public Shared Function RemoveInstancesFromModel(ByVal owlModel As Long) As Long
            Return RemoveAllInstances(owlModel)
        End Function

        ''' <summary>
        ''' On False, volume and area keep whatever values the caller passed in. Zero handles are
        ''' rejected before any kernel call.
        ''' </summary>
        Public Shared Function TryGetVolumeAndArea(ByVal owlModel As Long, ByVal instance As Long, ByRef volume As Double, ByRef area As Double) As Boolean
            If owlModel <> 0 AndAlso instance <> 0 Then
                ' IntPtr.Zero is passed for both optional arguments of GetVolume and GetArea.
                volume = GetVolume(instance, IntPtr.Zero, IntPtr.Zero)
                area = GetArea(instance, IntPtr.Zero, IntPtr.Zero)
                Return True
            Else
                Return False
            End If
        End Function

    End Class
End Namespace
