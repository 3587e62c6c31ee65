Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Decimator

' Members of ActorHelper.PlaneTests.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' Closes the OWL model.
        ''' </summary>
        Public Shared Sub CloseOwlModel(owlModel As Int64)
            ' Close model
            GeometryKernel.SaveOwlModelToMemoryBuffer(owlModel)
            ' The model is saved to the memory buffer before closing, because closing releases the
            ' handle.
            GeometryKernel.CloseModel(owlModel)
        End Sub

        ''' <summary>
        ''' Detects overlap if it exists between two actor.
        ''' </summary>
        ''' <param name="secondItem">Second actor to check overlap between it and the active one</param>
        ''' <param name="loadNormals">True if the user want to save normals in the buffer false otherwise.</param>
        ''' <param name="useFaces">True if faces property used for boolener calculation, false if the instance property is used</param>
        ''' <param name="geometryName">Name fo the owl model, where the geometries are store in the owl file</param>
        ''' <param name="getGeometry">True if there is no need for overlap result false otherwise - only the IsLarger has value</param>
        ''' <param name="IsLarger">Gives if the first_item is larger or not - this valiable is no matter if the overlap result exists or not</param>
        ''' <param name="numberOfIndices">Number of indices in the method output</param>
        ''' <param name="numberOfVertices">Number of vertices in the method output</param>
        ''' <param name="instanceVertices">Array that holds the transformed vertices of the geometry</param>
        ''' <param name="instanceIndices">Array that holds the indices of the geometry</param>
        ''' <returns>True if there is overlap between the first and second Item false otherwise</returns>
        Public Function TryFindOverlap(secondItem As Actor3D,
                                       loadNormals As Boolean,
                                       useFaces As Boolean,
                                       geometryName As String,
                                       getGeometry As Boolean,
                                       ByRef IsLarger As Boolean,
                                       ByRef numberOfIndices As Integer,
                                       ByRef numberOfVertices As Integer,
                                       ByRef numberOfFaces As Integer,
                                       ByRef instanceVertices As Double(),
                                       ByRef instanceIndices As Integer(),
                                       ByRef faceIndices As Integer()) As Boolean
            ' The function's return value starts as False. It becomes True only in the volume
            ' checks below.
            Dim owlModel As Int64
            Dim itemGeometryClass As Int64
            Dim itemGeometryProperty As Int64
            Dim itemGeometryTypeProperty As Int64
            Dim itemFullVolumeProperty As Int64
            Dim overlapItemInstance As Int64
            Dim myVolume As Double = 0
            Dim secondVolume As Double = 0
            Dim overlapVolume As Double = 0

            Dim FirstInstance As Int64
            Dim SecondInstance As Int64
            Dim classArray(0) As Long
            Dim classArraySecond(0) As Long

            Dim success As Boolean

            Try
                ' A fresh model is opened on every call. The Finally block closes it on every
                ' path, including Exit Function and exceptions.
                owlModel = GeometryKernel.OpenModel(IntPtr.Zero)
                SetFormatForOwlModelWithConceptualFaces(owlModel, loadNormals)

                success = False
                If useFaces Then
                    If TryCreateBoundaryRepresentationInstance(owlModel, Me._actor3d, True, Me._actor3d.Name, geometryName, False, FirstInstance) Then
                        If TryCreateBoundaryRepresentationInstance(owlModel, secondItem, True, secondItem.Name, geometryName, False, SecondInstance) Then
                            success = True
                        End If
                    End If
                Else
                    If Me.TryCreateBoundaryRepresentationInstance(owlModel, _actor3d, False, _actor3d.Name, geometryName, False, FirstInstance) Then
                        If Me.TryCreateBoundaryRepresentationInstance(owlModel, secondItem, False, secondItem.Name, geometryName, False, SecondInstance) Then
                            success = True
                        End If
                    End If
                End If
                ' Both instances must be created before any volume work. If either fails, the call
                ' returns False, and Finally still closes the model.
                If success = False Then
                    TryFindOverlap = False
                    Exit Function
                End If

                ' Set up volume properties
                itemGeometryClass = GeometryKernel.GetClassByName(owlModel, My.Resources.Resource_OwlModel_DataModelNameSpace & My.Resources.Resource_OwlModel_GeometryClassName)
                itemGeometryProperty = GeometryKernel.GetPropertyByName(owlModel, My.Resources.Resource_OwlModel_DataModelNameSpace & My.Resources.Resource_OwlModel_GeometryPropertyName)
                itemGeometryTypeProperty = GeometryKernel.GetPropertyByName(owlModel, My.Resources.Resource_OwlModel_DataModelNameSpace & My.Resources.Resource_OwlModel_GeometryTypePropertyName)
                itemFullVolumeProperty = GeometryKernel.GetPropertyByName(owlModel, My.Resources.Resource_OwlModel_DataModelNameSpace & My.Resources.Resource_OwlModel_FullVolumePropertyName)

                ' Create instance ready for overlap
                overlapItemInstance = GeometryKernel.CreateInstance(itemGeometryClass, "")

                classArray(0) = FirstInstance
                classArraySecond(0) = SecondInstance

                'get the volume of the first Item
                myVolume = 0.0
                secondVolume = 0.0
                overlapVolume = 0.0

                ' Both volumes are read back from the kernel and used only to decide which
                ' instance is treated as the larger one.
                myVolume = GeometryKernel.GetVolume(FirstInstance, IntPtr.Zero, IntPtr.Zero)
                secondVolume = GeometryKernel.GetVolume(SecondInstance, IntPtr.Zero, IntPtr.Zero)

                ' The larger instance goes into the geometry property and the smaller into the
                ' geometry-type property. On equal volumes the else branch runs and the second
                ' item is treated as the larger.
                If myVolume > secondVolume Then
                    GeometryKernel.SetObjectTypeProperty(overlapItemInstance, itemGeometryProperty, classArray, 1)
                    GeometryKernel.SetObjectTypeProperty(overlapItemInstance, itemGeometryTypeProperty, classArraySecond, 1)
                    GeometryKernel.SetDataTypeProperty(overlapItemInstance, itemFullVolumeProperty, CreateArgument(1L), 1)

                    overlapVolume = GeometryKernel.GetVolume(overlapItemInstance, IntPtr.Zero, IntPtr.Zero)
                    ' IsLarger is set only here. In the else branch it keeps whatever value the
                    ' caller passed in.
                    IsLarger = True

                    ' Overlap is reported when the result is empty or smaller than the larger
                    ' volume. With myVolume 10, an overlap of 4 gives True, while an overlap of 10
                    ' leaves the result False.
                    If overlapVolume = 0.0 OrElse overlapVolume < myVolume Then
                        TryFindOverlap = True
                    End If
                Else
                    GeometryKernel.SetObjectTypeProperty(overlapItemInstance, itemGeometryProperty, classArraySecond, 1)
                    GeometryKernel.SetObjectTypeProperty(overlapItemInstance, itemGeometryTypeProperty, classArray, 1)
                    GeometryKernel.SetDataTypeProperty(overlapItemInstance, itemFullVolumeProperty, CreateArgument(1L), 1)

                    overlapVolume = GeometryKernel.GetVolume(overlapItemInstance, IntPtr.Zero, IntPtr.Zero)

                    If overlapVolume = 0.0 OrElse overlapVolume < secondVolume Then
                        TryFindOverlap = True
                    End If
                End If
                ' Do we have geometry?
                If getGeometry Then
                    If useFaces Then
                        Dim itemNumberOfIndices As Integer = 0
                        Dim itemNumberOfVertices As Integer = 0
                        Dim itemNumberOfFaces As Integer = 0
                        Dim stride As Integer = 0

                        If loadNormals Then stride = 6 Else stride = 3

                        ' The counts are written only when TryGetFaces succeeds. Otherwise the
                        ' ByRef counts keep the caller's values.
                        If TryGetFaces(overlapItemInstance, owlModel, True, itemNumberOfIndices, itemNumberOfVertices, itemNumberOfFaces) Then
                            numberOfVertices = itemNumberOfVertices
                            numberOfIndices = itemNumberOfIndices
                            numberOfFaces = itemNumberOfFaces
                        End If
                    Else
                        Dim lNumberOfVertices As Int64 = 0
                        Dim lNumberOfIndices As Int64 = 0
                        Dim lNumberOfPrimitiveGroups As Int64 = 0

                        GeometryKernel.CalculateInstance(overlapItemInstance, lNumberOfVertices, lNumberOfIndices, lNumberOfPrimitiveGroups)
                        ' With zero indices nothing is allocated, and the ByRef counts keep the
                        ' caller's values.
                        If lNumberOfIndices <> 0 Then
                            ' The vertex buffer holds six doubles per vertex and the index buffer
                            ' four integers per index. The results go into the shared
                            ' DecimatorLibrary buffers, and every call replaces them. A count out
                            ' of Integer range raises OverflowException, which the Catch turns
                            ' into False.
                            ReDim DecimatorLibrary.instanceVertexBuffer(CType(lNumberOfVertices, Integer) * 6 - 1)
                            ReDim DecimatorLibrary.instanceIndexBuffer(CType(lNumberOfIndices, Integer) * 4 - 1)

                            GeometryKernel.UpdateInstanceVertexBuffer(overlapItemInstance, DecimatorLibrary.instanceVertexBuffer) 'not fit with the first Item
                            GeometryKernel.UpdateInstanceIndexBuffer(overlapItemInstance, DecimatorLibrary.instanceIndexBuffer)

                            numberOfIndices = CType(lNumberOfIndices, Integer)
                            numberOfVertices = CType(lNumberOfVertices, Integer)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception during the kernel work makes the call return False instead of
                ' propagating.
                TryFindOverlap = False
            Finally
                GeometryKernel.CloseModel(owlModel)
            End Try

            If TryFindOverlap = True Then Return True

            Return False
        End Function
        ''' <summary>
        ''' This overload always uses the instance property (useFaces False) and drops the face
        ''' count and face indices.
        ''' </summary>
        Public Function TryFindOverlap(secondItem As Actor3D,
                                       loadNormals As Boolean,
                                       geometryName As String,
                                       getGeometry As Boolean,
                                       ByRef IsLarger As Boolean,
                                       ByRef numberOfIndices As Integer,
                                       ByRef numberOfVertices As Integer,
                                       ByRef instanceVertices As Double(),
                                       ByRef instanceIndices As Integer()) As Boolean
            Dim numberOfFaces As Integer = 0
            Dim faceIndices As Integer() = Nothing
            Return Me.TryFindOverlap(secondItem, loadNormals, False, geometryName, getGeometry, IsLarger, numberOfIndices, numberOfVertices, numberOfFaces, instanceVertices, instanceIndices, faceIndices)
        End Function

        ''' <summary>
        ''' Tries to create an instance of the actor. (Instances can be intersected, unified or subtracted.)
        ''' </summary>
        Public Shared Overloads Function TryCreateBoundaryRepresentationInstance(owlModel As Int64, actor As Actor3D, useFaces As Boolean, geometryName As String, ByRef instance As Int64) As Boolean
            ' A zero model handle fails at once, without calling the kernel.
            If owlModel = 0 Then Return False

            'Create instance
            If TryCreateBoundaryRepresentationInstance(owlModel, actor, useFaces, Nothing, geometryName, False, instance) Then Return True

            Return False
        End Function

End Class
End Namespace
