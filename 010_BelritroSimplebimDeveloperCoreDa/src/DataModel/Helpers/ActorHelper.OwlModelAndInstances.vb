' Wraps geometry kernel calls that create models and remove or clear instances, all identified by
' Long handles. Model creation opens a model with a zero pointer and sets its format before the
' handle is checked. The removal helpers pass the handle on and return the result without checking
' it. A private test tells whether a face points toward the camera.
Imports Belritro.Simplebim.Developer.Core.Application.GeometryKernel
Imports Belritro.Simplebim.Developer.Core.Math.Double


Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper


        ''' <summary>
        ''' Takes the dot product of the normal and the view direction, adds faceDistance, and
        ''' divides by the direction's length. Normal (0,0,1), view (0,0,2) and distance -1 give
        ''' (2-1)/2 = 0.5, so True. Because the test is "not below zero", a NaN ratio also gives
        ''' True.
        ''' </summary>
        Private Function IsFacingCamera(ByVal cameraViewDirection As Vector3, ByVal faceDistance As Double, ByVal faceNormal As Vector3) As Boolean
            Dim distance As Double = faceNormal.X * cameraViewDirection.X + faceNormal.Y * cameraViewDirection.Y + faceNormal.Z * cameraViewDirection.Z + faceDistance
            Dim length As Double = System.Math.Sqrt(cameraViewDirection.X * cameraViewDirection.X + cameraViewDirection.Y * cameraViewDirection.Y + cameraViewDirection.Z * cameraViewDirection.Z)
            If Not (distance / length < 0.0) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function TryCreateOwlModel(ByRef owlModel As Long) As Boolean
            owlModel = GeometryKernel.OpenModel(IntPtr.Zero)
            ' The format is set before the zero check, so this call also runs when no model was
            ' opened.
            SetFormatForOwlModelWithConceptualFaces(owlModel, True)
            ' A zero handle from OpenModel means no model was created. The ByRef value is still
            ' set to that zero.
            If owlModel <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function


        Public Shared Function TryCreateOwlModelWithConceptualFaces(ByRef owlModel As Long) As Boolean
            owlModel = GeometryKernel.OpenModel(IntPtr.Zero)
            ' Same steps as TryCreateOwlModel, including the True format flag.
            SetFormatForOwlModelWithConceptualFaces(owlModel, True)
            If owlModel <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function




        Public Shared Sub ClearInstanceBuffers(ByVal instance As Long)
            ClearedInstanceExternalBuffers(instance)
        End Sub


        Public Shared Function TryRemoveInstance(ByVal instance As Long) As Boolean
            ' True when RemoveInstance returns zero or a negative value. Any positive result
            ' gives False.
            If GeometryKernel.RemoveInstance(instance) <= 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function RemoveInstancesRecursively(ByVal instance As Long) As Long
            ' Returns the helper's Long result unchanged, with no success check.
            Return RemoveInstanceRecursively(instance)
        End Function

        Public Shared Function RemoveInstancesFromModel(ByVal owlModel As Long) As Long
            ' Passes the model handle to the kernel and returns its result as is.
            Return GeometryKernel.RemoveInstances(owlModel)
        End Function


    End Class
End Namespace
