Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.GeometryKernel
Imports Belritro.Simplebim.Developer.Core.Simplebim
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ObjectClasses.BoundaryRepresentations

' Members of ActorHelper.InstanceFaces.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' Tries to optimize boolean operations by performing them in 50 face chunks, and then boolea-ing these chunks together. This improves performance.
        ''' </summary>
        ''' <param name="owlModel"></param>
        ''' <param name="faceObjects"></param>
        ''' <param name="useOpenings"></param>
        ''' <param name="faces"></param>
        ''' <returns></returns>
        Public Shared Function TryBooleanOperation2DUnionOptimized(ByVal owlModel As Long,
                                                                   ByVal faceObjects As List(Of Face),
                                                                   ByVal includeNormalsToFaces As Boolean,
                                                                   ByVal useOpenings As Boolean,
                                                                   ByVal operationType As BooleanOperationType,
                                                                   ByRef faces As List(Of Face)) As Boolean

            Dim iter As Integer
            Dim faceObjectsCount As Integer
            Dim totalIter As Integer

            Dim currentChunk As List(Of Face)
            Dim resultingArray As List(Of Face)

            'initializw
            iter = 0
            totalIter = 0
            ' With an empty list the loop never runs, resultingArray stays Nothing and the method
            ' returns False with faces unchanged.
            faceObjectsCount = faceObjects.Count
            ' The first face of each chunk is passed both as the first item and inside the second
            ' chain. Union with itself does not change the result.
            currentChunk = New List(Of Face)
            resultingArray = Nothing

            'prepare chunks
            For Each item As Face In faceObjects

                'prepare current chunk
                currentChunk.Add(item)

                'process the iteration
                iter += 1
                ' A chunk closes once 50 new faces have been added, or at the last face. With 120
                ' faces the unions are faces 1-50, then that result plus faces 51-100, then that
                ' result plus faces 101-120.
                totalIter += 1

                'then do the job
                If iter > 49 OrElse totalIter = faceObjectsCount Then

                    'clear if not nothing
                    If resultingArray IsNot Nothing Then

                        ' Cleared before each union because the result is passed ByRef and is only
                        ' replaced on success. If a chunk's union fails, the list stays empty and
                        ' the next chunk starts with only its own new faces.
                        resultingArray.Clear()

                    End If

                    'union the chink, always add resulting array as faces
                    TryBooleanOperation2D(owlModel, currentChunk(0), currentChunk, includeNormalsToFaces, useOpenings, BooleanOperationType.Union,
                                          BooleanOperationType.Union, resultingArray)

                    'store result and reinitalize chink
                    currentChunk = New List(Of Face)

                    'add here results
                    If resultingArray IsNot Nothing Then

                        ' The faces of this chunk's union are copied into the new chunk, so each
                        ' later union also merges everything unioned so far.
                        For Each res As Face In resultingArray

                            currentChunk.Add(res)

                        Next

                    End If

                    'reinit the iteration
                    iter = 0

                End If

            Next

            'then check the result
            If resultingArray IsNot Nothing AndAlso resultingArray.Count > 0 Then

                faces = resultingArray
                Return True

            End If

            ' Also reached when the last chunk's union failed or gave no faces. Faces is only
            ' assigned on the True path.
            Return False

        End Function

        ''' <summary>
        ''' Creates union of face objects.
        ''' </summary>
        ''' <param name="owlModel"></param>
        ''' <param name="items">List of face objects to union.</param>
        ''' <param name="faces">Output face objects.</param>
        ''' <returns>Returns true if successful.</returns>
        Public Shared Function TryBooleanOperation2DUnion(ByVal owlModel As Long,
                                                          ByVal items As List(Of Face),
                                                          ByVal includeNormalsToFaces As Boolean,
                                                          ByVal useOpenings As Boolean,
                                                          ByRef faces As List(Of Face),
                                                          ByRef booleanInstance As Long) As Boolean

            Dim classHandle As Long
            Dim listPropertyHandle As Long
            Dim itemsArray() As Long
            Dim iter As Integer
            Dim resultInstance As Long
            Dim instanceHandleFirst As Long
            Dim instanceHandleSecond As Long
            Dim instance As Long

            If (Not items Is Nothing AndAlso items.Count = 0) Then

                ' An empty list returns False before any kernel instance is created.
                Return False

            End If

            ' All faces after the first are grouped into one pair-of-objects instance, so a single
            ' union call merges the first face with all of them instead of chaining one call per
            ' face.
            classHandle = GeometryKernel.GetClassByName(owlModel, PrepareKernelString("CPairOfObjects"))
            listPropertyHandle = GeometryKernel.GetPropertyByName(owlModel, PrepareKernelString("pObjects"))

            'first the base object
            instanceHandleFirst = CreateFace(owlModel, items(0), False, useOpenings, True)
            ' The caller's list is changed: its first face is removed here and not put back. If
            ' one face was passed, the ReDim below sizes the array to -1, which gives an empty
            ' array, so the kernel list property receives no objects.
            items.RemoveAt(0)

            'prepare array
            ReDim itemsArray(items.Count - 1)

            'loop through items and get array
            For iter = 0 To items.Count - 1

                'get instancehandle second
                instanceHandleSecond = CreateFace(owlModel, items(iter), False, useOpenings, True)

                'add
                itemsArray(iter) = instanceHandleSecond

            Next

            'create new instance and assign values
            instance = GeometryKernel.CreateInstance(classHandle, String.Empty)

            'push list to property
            GeometryKernel.SetObjectTypeProperty(instance, listPropertyHandle, itemsArray, itemsArray.Length)

            'DO BOOLEAN
            resultInstance = BooleanOperation(owlModel, instanceHandleFirst, instance, BooleanOperationType.Union)

            ' This is set before tessellation, so it holds the kernel result even when the method
            ' then returns False because no faces could be made.
            booleanInstance = resultInstance

            'funally tesselate the result into faces and return true if get the faces
            Return TryGetFacesForInstance(resultInstance,
                                          owlModel,
                                          includeNormalsToFaces,
                                          faces)

        End Function

        ''' <summary>
        ''' Creates boolean operation beetween two items.
        ''' </summary>
        ''' <param name="firstItem">Face that defines first item.</param>
        ''' <param name="secondItems">Faces that defines second items.</param>
        ''' <param name="faces">Boolean operation result.</param>
        ''' <returns>Returns true if successful.</returns>
        Public Shared Function TryBooleanOperation2D(ByVal owlModel As Long,
                                                     ByVal firstItem As Face,
                                                     ByVal secondItems As List(Of Face),
                                                     ByVal includeNormalsToFaces As Boolean,
                                                     ByVal useOpenings As Boolean,
                                                     ByVal operationTypeFirst As BooleanOperationType,
                                                     ByVal operationTypeSecond As BooleanOperationType,
                                                     ByRef faces As List(Of Face)) As Boolean

            'vars
            Dim instanceHandleFirst As Long
            ' The second items are first folded into one solid with operationTypeSecond. The first
            ' item is then combined with that solid using operationTypeFirst. For example, a
            ' subtraction first and Union second takes away the union of all second faces from the
            ' first face.
            Dim instanceFirstResult As Long
            Dim instanceSecondResult As Long
            Dim iter As Integer

            'init
            instanceSecondResult = 0

            'construct second boolean chain
            If secondItems.Count = 1 Then

                ' secondItems must hold at least one face. An empty list goes to the Else branch
                ' and indexes item 0.
                instanceSecondResult = CreateFace(owlModel, secondItems(0), False, useOpenings, True)

            Else

                'create
                iter = 2

                Dim instanceHandleFirstSecondChain As Long
                Dim instanceHandleSecondSecondChain As Long
                Dim instanceHandleLoopSecondChain As Long

                instanceHandleFirstSecondChain = CreateFace(owlModel, secondItems(0), False, useOpenings, True)
                instanceHandleSecondSecondChain = CreateFace(owlModel, secondItems(1), False, useOpenings, True)

                'boolean first
                instanceSecondResult = BooleanOperation(owlModel, instanceHandleFirstSecondChain, instanceHandleSecondSecondChain, operationTypeSecond)

                ' Each new item is the first operand and the running result the second. For an
                ' operation where order matters, this order decides the result.
                While iter < secondItems.Count

                    'create instance & boolean second
                    instanceHandleLoopSecondChain = CreateFace(owlModel, secondItems(iter), False, useOpenings, True)

                    'boolean
                    instanceSecondResult = BooleanOperation(owlModel, instanceHandleLoopSecondChain, instanceSecondResult, operationTypeSecond)

                    'increment
                    iter += 1

                End While

            End If

            'create instance first
            instanceHandleFirst = CreateFace(owlModel, firstItem, False, useOpenings, True)

            'then do boolean operation
            instanceFirstResult = BooleanOperation(owlModel, instanceHandleFirst, instanceSecondResult, operationTypeFirst)

            'finally create faces from solid
            Return TryGetFacesForInstance(instanceFirstResult,
                                          owlModel,
                                          includeNormalsToFaces,
                                          faces)

        End Function

End Class
End Namespace
