Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers

Partial Public NotInheritable Class ActorHelper

#Region "Boolean operations"

    ''' <summary>
    ''' Builds a chain of Clipping instances, one per plane in validPlanes order. The first clips
    ''' instanceBoundaryRepresentation, and each later one clips the previous Clipping. On return
    ''' previousClipping holds the last link, which is the fully clipped shape. Its incoming value
    ''' is never used as a boundary; with an empty list nothing is created and previousClipping
    ''' keeps that incoming value.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub CreateClippingInstances(ByVal owlModel As Long, ByVal instanceBoundaryRepresentation As Long, ByRef previousClipping As Long, ByVal allPlaneInstances As List(Of Long), ByVal allClippingInstances As List(Of Long), ByVal validPlanes As List(Of Plane3D))
        ' Retrieve class and properties
        Dim clippingClass = GeometryKernel.GetClassByName(owlModel, "Clipping")
        Dim planeClass = GeometryKernel.GetClassByName(owlModel, "Plane")
        Dim planeXProp = GeometryKernel.GetPropertyByName(owlModel, "planeX")
        Dim planeYProp = GeometryKernel.GetPropertyByName(owlModel, "planeY")
        Dim planeZProp = GeometryKernel.GetPropertyByName(owlModel, "planeZ")
        Dim planeDProp = GeometryKernel.GetPropertyByName(owlModel, "planeD")
        Dim planeRelationPlaneProp = GeometryKernel.GetPropertyByName(owlModel, "planeRelationPlane")
        Dim clipBoundaryProp = GeometryKernel.GetPropertyByName(owlModel, "clippingBoundary")
        ' Variable used to define if it is the first clip
        Dim firstClipping As Boolean = True
        For Each plane3D In validPlanes
            ' Get plane data
            Dim planeVector = plane3D.PlaneVector
            Dim planePoint = plane3D.PlanePoint
            ' This is D of the plane equation aX + bY + cZ + D = 0 through planePoint, i.e. D =
            ' -(normal · point). E.g. normal (0, 0, 1) through (2, 3, 5) gives D = -5.
            Dim coeffD As Double = -planeVector.mX * planePoint.mX - planeVector.mY * planePoint.mY - planeVector.mZ * planePoint.mZ
            ' Create plane instances
            Dim planeInstance = GeometryKernel.CreateInstance(planeClass, String.Empty)
            ' Every plane and clipping instance created here is appended to the caller's lists, so
            ' the caller holds all their ids; none are deleted in this method.
            allPlaneInstances.Add(planeInstance)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeXProp, planeVector.mX, 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeYProp, planeVector.mY, 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeZProp, planeVector.mZ, 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, planeDProp, coeffD, 1)
            ' Create clipping instances
            Dim planeUsed(1) As Long
            planeUsed(0) = planeInstance
            Dim clipInstance = GeometryKernel.CreateInstance(clippingClass, String.Empty)
            allClippingInstances.Add(clipInstance)
            Dim output(0) As Long
            ' The two branches differ only in the boundary operand. The order of validPlanes
            ' therefore sets the nesting of the clips.
            If firstClipping Then
                output(0) = instanceBoundaryRepresentation
                GeometryKernel.SetObjectTypeProperty(clipInstance, clipBoundaryProp, output, 1)
                GeometryKernel.SetObjectTypeProperty(clipInstance, planeRelationPlaneProp, planeUsed, 1)
                firstClipping = False
            Else
                output(0) = previousClipping
                GeometryKernel.SetObjectTypeProperty(clipInstance, clipBoundaryProp, output, 1)
                GeometryKernel.SetObjectTypeProperty(clipInstance, planeRelationPlaneProp, planeUsed, 1)
            End If
            ' This is updated on every iteration so the next clip takes this one as its boundary.
            previousClipping = clipInstance
        Next
    End Sub

    ''' <summary>
    ''' Create a boolean 3D instance and return id
    ''' </summary>
    ''' <param name="owlModel"></param>
    ''' <param name="first"></param>
    ''' <param name="second"></param>
    ''' <param name="operationType"></param>
    ''' <param name="boolean3d"></param>
    ''' <param name="instances"></param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Sub CreateBoolean3dInstance(ByVal owlModel As Long, ByVal first As Long, ByVal second As Long, ByVal operationType As BooleanOperationType, ByRef boolean3d As Long, ByVal instances As List(Of Long))
        Dim booleanClass = GeometryKernel.GetClassByName(owlModel, "Boolean3D")
        Dim firstOperandProperty = GeometryKernel.GetPropertyByName(owlModel, "firstOperand")
        Dim secondOperandProperty = GeometryKernel.GetPropertyByName(owlModel, "secondOperand")
        Dim operationTypeProperty = GeometryKernel.GetPropertyByName(owlModel, "BooleanOperationTypeInt")

        ' The new instance is appended to instances and returned through boolean3d; this method
        ' does not delete it.
        Dim instance = GeometryKernel.CreateInstance(booleanClass, String.Empty)
        Dim entityToOperateId(0) As Long
        entityToOperateId(0) = first
        Dim entityResaultId(0) As Long
        entityResaultId(0) = second

        GeometryKernel.SetObjectTypeProperty(instance, firstOperandProperty, entityToOperateId, 1)
        GeometryKernel.SetObjectTypeProperty(instance, secondOperandProperty, entityResaultId, 1)
        ' The operation type is stored as its Long value under BooleanOperationTypeInt.
        GeometryKernel.SetDataTypeProperty(instance, operationTypeProperty, CLng(operationType), 1)
        boolean3d = instance
        instances.Add(boolean3d)
    End Sub


    ''' <summary>
    ''' Performs a 3D boolean operation between 2 objects.
    '''
    ''' The boolean operations are performance depending on the current implementation and geometry. If 
    ''' operations fail for objects this might be caused by either by a timeout, unsupported geometry
    ''' or due to a failure in a geometry library.
    ''' </summary>
    ''' <param name="owlModel"></param>  
    ''' <param name="firstItem">First object instance.</param>
    ''' <param name="secondItem">Second object instance.</param>
    ''' <param name="operationType">Type of 3D boolean (Union, Intersection, Difference).</param>
    ''' <param name="calculateVolume">Calculate Boolean result object volume.</param>
    ''' <param name="calculateArea">Calculate Boolean result object surface area.</param>
    ''' <param name="volume">Boolean result object volume.</param>
    ''' <param name="area">Boolean result object surface area.</param>
    ''' <param name="booleanOperationInstance">Boolean 3D operation result instance.</param>
    ''' <returns>true if operation is successfull, otherwise false</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function TryBooleanOperation3D(ByVal owlModel As Long,
                                                 ByVal firstItem As Long,
                                                 ByVal secondItem As Long,
                                                 ByVal operationType As BooleanOperationType,
                                                 ByVal calculateVolume As Boolean,
                                                 ByVal calculateArea As Boolean,
                                                 ByRef volume As Double,
                                                 ByRef area As Double,
                                                 ByRef booleanOperationInstance As Long
                                                 ) As Boolean
        If owlModel = 0 Then
            Return False
        End If

        Dim b3d As Long = 0
        ' Unlike the other overloads, item ids of 0 are not rejected here; they are passed
        ' straight to TryCreateBooleanOperation.
        If TryCreateBooleanOperation(owlModel, firstItem, secondItem, operationType, b3d) Then

            ' Check if something was created
            If b3d = 0 Then
                ' A reported success that produced no instance still counts as failure, and the
                ' outputs are left unchanged.
                Return False
            End If

            ' Calculate area and volumes
            If calculateArea Then
                ' If very complex one, calculation can be very slow.
                area = GeometryKernel.GetArea(b3d, IntPtr.Zero, IntPtr.Zero)
            End If
            ' Area and volume are read from the result instance only when requested; otherwise the
            ' ByRef values keep what the caller passed.
            If calculateVolume Then
                ' If very complex one, calculation can be very slow.
                volume = GeometryKernel.GetVolume(b3d, IntPtr.Zero, IntPtr.Zero)
            End If

            ' The result instance is handed to the caller and is not deleted here.
            booleanOperationInstance = b3d

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Performs a 3D boolean operation for multiple objects.
    '''
    ''' The boolean operations are performance depending on the current implementation and geometry. If 
    ''' operations fail for objects this might be caused by either by a timeout, unsupported geometry
    ''' or due to a failure in a geometry library. If the operation fails, the intermediate instances will be not
    ''' deleted! The users should delete them, when he handles the exception.
    ''' </summary>
    ''' <param name="owlModel"></param>
    ''' <param name="items">Array with instance ids.</param>
    ''' <param name="operationType">Type of 3D boolean (Union, Intersection, Difference).</param>
    ''' <param name="calculateVolume">Calculate Boolean result object volume.</param>
    ''' <param name="calculateArea">Calculate Boolean result object surface area.</param>
    ''' <param name="volume">Boolean result object volume.</param>
    ''' <param name="area">Boolean result object surface area.</param>
    ''' <param name="booleanOperationInstance">Boolean 3D operation result instance.</param>
    ''' <returns>true if operation is successfull, otherwise false</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function TryBooleanOperation3D(ByVal owlModel As Long,
                                                 ByVal items As Long(),
                                                 ByVal operationType As BooleanOperationType,
                                                 ByVal calculateVolume As Boolean,
                                                 ByVal calculateArea As Boolean,
                                                 ByRef volume As Double,
                                                 ByRef area As Double,
                                                 ByRef booleanOperationInstance As Long
                                                 ) As Boolean
        ' items.Length is read without a Nothing check, so a Nothing array throws instead of
        ' returning False.
        If owlModel = 0 OrElse items.Length = 0 Then
            Return False
        End If

        ' The operation folds left: {A, B, C} gives (A op B) op C, and each intermediate result
        ' becomes the first operand of the next step. With a single item the loop does not run,
        ' and items(0) itself is returned with its own area and volume, without any boolean
        ' instance.
        Dim last As Long = items(0)
        Dim current As Long = 0
        Dim i As Integer = 1
        Dim b3d As Long = 0
        While i < items.Length
            current = items(i)
            b3d = 0
            ' A failing step returns at once. Boolean instances from earlier steps stay in the
            ' model, and booleanOperationInstance, area and volume are not written.
            If Not TryCreateBooleanOperation(owlModel, last, current, operationType, b3d) Then
                Return False
            End If
            last = b3d
            i += 1
        End While

        ' This catches a single item whose id is 0, and a step that reported success while leaving
        ' b3d at 0.
        If last = 0 Then
            Return False
        End If

        If calculateArea Then
            ' If very complex one, calculation can be very slow.
            area = GeometryKernel.GetArea(last, IntPtr.Zero, IntPtr.Zero)
        End If
        If calculateVolume Then
            ' If very complex one, calculation can be very slow.
            volume = GeometryKernel.GetVolume(last, IntPtr.Zero, IntPtr.Zero)
        End If

        booleanOperationInstance = last
        Return True
    End Function

#End Region

#Region "Find overlaps"

    ''' <summary>
    ''' Compares a unit object with a second object.
    ''' </summary>
    ''' <param name="owlModel"></param>
    ''' <param name="firstItem">Unit object id.</param>
    ''' <param name="secondItem">Second object id. Can be unit or sub object.</param>
    ''' <param name="loadNormals">Load normals of second object.</param>
    ''' <param name="geometryName">Name of geometry. If null or does not exist default geometry is used.</param>
    ''' <param name="getGeometry">Get the geometry of the boolean operatio</param>
    ''' <param name="IsLarger">Is the second object larger than the first one?</param>
    ''' <param name="numberOfIndices">number of indices in the mesh of the extracted geometry</param>
    ''' <param name="numberOfVertices">number of vertices in the mesh of the extracted geometry</param>
    ''' <param name="numberOfFaces">number of faces in the mesh of the extracted geometry</param>
    ''' <param name="instanceVertices">mesh vertices for the extracted geometry</param>
    ''' <param name="instanceIndices">mesh indices for the extracted geometry</param>
    ''' <param name="faceIndices">mesh faces for the extracted geometry</param>
    ''' <returns>true if an overlap with the second object is detected, otherwise false.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function TryFindOverlap(ByVal owlModel As Long,
                                          ByVal firstItem As Long,
                                          ByVal secondItem As Long,
                                          ByVal loadNormals As Boolean,
                                          ByVal geometryName As String,
                                          ByVal getGeometry As Boolean,
                                          ByRef IsLarger As Boolean,
                                          ByRef numberOfIndices As Integer,
                                          ByRef numberOfVertices As Integer,
                                          ByRef numberOfFaces As Integer,
                                          ByRef instanceVertices As Double(),
                                          ByRef instanceIndices As Integer(),
                                          ByRef faceIndices As Integer()
                                          ) As Boolean

        Dim val1 As Double
        Dim val2 As SpatialRelationship
        ' This overload uses a tolerance of 0.0 and discards the result volume and relation.
        ' IsLarger receives isFirstItemLarger, so it reports whether the first item is the larger
        ' one.
        Return TryFindOverlap(owlModel, firstItem, secondItem, 0.0R, loadNormals, geometryName, getGeometry, IsLarger, numberOfIndices, numberOfVertices, numberOfFaces, instanceVertices, instanceIndices, faceIndices, val1, val2)
    End Function

    ''' <summary>
    ''' Compares a unit object with a second object.
    ''' </summary>
    ''' <param name="owlModel"></param>
    ''' <param name="firstItem">Unit object id.</param>
    ''' <param name="secondItem">Second object id. Can be unit or sub object.</param>
    ''' <param name="volumeToleranceInRefGeomUnits">Tolerance value for declaring duplicate and overlap elements.</param>
    ''' <param name="includeNormals">Load normals of second object.</param>
    ''' <param name="geometryName">Name of geometry. If null or does not exist default geometry is used.</param>
    ''' <param name="getGeometry">Get the geometry of the boolean operation</param>
    ''' <param name="isFirstItemLarger">Is the larger of the two objects the first one?</param>
    ''' <param name="numberOfIndices">number of indices in the mesh of the extracted geometry</param>
    ''' <param name="numberOfVertices">number of vertices in the mesh of the extracted geometry</param>
    ''' <param name="numberOfFaces">number of faces in the mesh of the extracted geometry</param>
    ''' <param name="instanceVertices">mesh vertices for the extracted geometry</param>
    ''' <param name="instanceIndices">mesh indices for the extracted geometry</param>
    ''' <param name="faceIndices">mesh faces for the extracted geometry</param>
    ''' <param name="differenceVolumeInRefGeomUnits">Volume difference between the two volumes resulting from the boolean operation of the two items</param>
    ''' <param name="spatialRelation">Type of relationship between geometries</param>
    ''' <returns>true if an overlap with the second volume is detected, otherwise false.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function TryFindOverlap(ByVal owlModel As Long,
                                          ByVal firstItem As Long,
                                          ByVal secondItem As Long,
                                          ByVal volumeToleranceInRefGeomUnits As Double,
                                          ByVal includeNormals As Boolean,
                                          ByVal geometryName As String,
                                          ByVal getGeometry As Boolean,
                                          ByRef isFirstItemLarger As Boolean,
                                          ByRef numberOfIndices As Integer,
                                          ByRef numberOfVertices As Integer,
                                          ByRef numberOfFaces As Integer,
                                          ByRef instanceVertices As Double(),
                                          ByRef instanceIndices As Integer(),
                                          ByRef faceIndices As Integer(),
                                          ByRef differenceVolumeInRefGeomUnits As Double,
                                          ByRef spatialRelation As SpatialRelationship
                                          ) As Boolean
        ' Zero ids are rejected before any instance is created, so there is nothing to delete.
        ' spatialRelation and the other ByRef outputs are left untouched on this path, not reset
        ' to None.
        If owlModel = 0 OrElse firstItem = 0 OrElse secondItem = 0 Then
            Return False
        End If

        Dim found As Boolean = False
        Dim numberOfInstances As Integer = 0
        If owlModel <> 0 Then
            Dim b3d As Long = 0
            Try

                Dim firstOperand As Long = firstItem
                Dim secondOperand As Long = secondItem

                Dim booleanClass = GeometryKernel.GetClassByName(owlModel, "Boolean3D")
                Dim firstOperandProperty = GeometryKernel.GetPropertyByName(owlModel, "firstOperand")
                Dim secondOperandProperty = GeometryKernel.GetPropertyByName(owlModel, "secondOperand")
                Dim operationTypeProperty = GeometryKernel.GetPropertyByName(owlModel, "BooleanOperationTypeInt")

                ' This instance exists only for this call. Finally deletes it on every path, so
                ' its id never reaches the caller; only the mesh arrays read from it do.
                b3d = GeometryKernel.CreateInstance(booleanClass, String.Empty)
                Dim firstOperandId(0) As Long
                firstOperandId(0) = firstOperand
                Dim secondOperandId(0) As Long
                secondOperandId(0) = secondOperand

                ' Calculate areas to define which sub-object should create the difference instances, and hit tests should be executed.
                Dim firstVolume As Double = 0
                Dim secondVolume As Double = 0
                ' Both input volumes are computed on every call, in addition to the result volume.
                ' For very complex geometry these calls can be slow.
                firstVolume = GeometryKernel.GetVolume(firstOperand, IntPtr.Zero, IntPtr.Zero)
                secondVolume = GeometryKernel.GetVolume(secondOperand, IntPtr.Zero, IntPtr.Zero)
                ' Ties go to the else branch, so with equal volumes the second item is treated as
                ' the larger one and becomes the first operand. isFirstItemLarger is set to True
                ' in the first branch and to False in the else branch.
                If firstVolume > secondVolume Then
                    isFirstItemLarger = True
                    ' The first operand is greater than the second one.
                    GeometryKernel.SetObjectTypeProperty(b3d, firstOperandProperty, firstOperandId, 1)
                    GeometryKernel.SetObjectTypeProperty(b3d, secondOperandProperty, secondOperandId, 1)
                    ' The larger element is always the first operand of operation type 3. The
                    ' volume of that result is what the classification below compares against zero
                    ' and against the smaller volume.
                    GeometryKernel.SetDataTypeProperty(b3d, operationTypeProperty, 3L, 1)

                    ' The result volume is written to the ByRef output before classification, so
                    ' the caller receives it even when the method returns False.
                    differenceVolumeInRefGeomUnits = GeometryKernel.GetVolume(b3d, IntPtr.Zero, IntPtr.Zero)

                    ' true when no need to run each size separately. If the volume of two objects are mostly the same, filtering with the half proportion
                    ' would not get the result in a reasonable amount of time.
                    Dim execHitTestForEachSide As Boolean = volumeToleranceInRefGeomUnits < secondVolume AndAlso DoublesEquivalent(differenceVolumeInRefGeomUnits, 0, volumeToleranceInRefGeomUnits)

                    ' When the smaller volume is above the tolerance and the result volume is
                    ' equivalent to zero within the tolerance, found stays False and the method
                    ' reports no relation. If the smaller volume does not exceed the tolerance, a
                    ' relation is always reported. E.g. first 10, second 4: a result equivalent to
                    ' 4 gives Inside, one equivalent to 0 gives no match, anything else gives
                    ' Overlapping.
                    If (Not execHitTestForEachSide) Then
                        found = True

                        If DoublesEquivalent(firstVolume, secondVolume, volumeToleranceInRefGeomUnits) Then
                            spatialRelation = SpatialRelationship.Duplicate
                        ElseIf DoublesEquivalent(differenceVolumeInRefGeomUnits, secondVolume, volumeToleranceInRefGeomUnits) Then
                            spatialRelation = SpatialRelationship.Inside
                        Else
                            spatialRelation = SpatialRelationship.Overlapping
                        End If
                    End If
                Else
                    isFirstItemLarger = False
                    ' The second operand is greater than the first one.
                    GeometryKernel.SetObjectTypeProperty(b3d, firstOperandProperty, secondOperandId, 1)
                    GeometryKernel.SetObjectTypeProperty(b3d, secondOperandProperty, firstOperandId, 1)
                    GeometryKernel.SetDataTypeProperty(b3d, operationTypeProperty, 3L, 1)

                    differenceVolumeInRefGeomUnits = GeometryKernel.GetVolume(b3d, IntPtr.Zero, IntPtr.Zero)

                    ' true when no need to run each size separately. If the volume of two objects are mostly the same, filtering with the half proportion
                    ' would not get the result in a reasonable amount of time.
                    Dim execHitTestForEachSide As Boolean = volumeToleranceInRefGeomUnits <= firstVolume AndAlso DoublesEquivalent(differenceVolumeInRefGeomUnits, 0, volumeToleranceInRefGeomUnits)

                    ' This is the same rule with the first item as the smaller one. Here a smaller
                    ' volume exactly equal to the tolerance still allows the zero-result test,
                    ' while the other branch needs the tolerance strictly below the smaller
                    ' volume.
                    If (Not execHitTestForEachSide) Then
                        found = True

                        ' Duplicate is tested before Inside, in this branch as in the other one,
                        ' so it does not depend on which item has the larger volume.
                        If DoublesEquivalent(firstVolume, secondVolume, volumeToleranceInRefGeomUnits) Then
                            spatialRelation = SpatialRelationship.Duplicate
                        ElseIf DoublesEquivalent(differenceVolumeInRefGeomUnits, firstVolume, volumeToleranceInRefGeomUnits) Then
                            spatialRelation = SpatialRelationship.Inside
                        Else
                            spatialRelation = SpatialRelationship.Overlapping
                        End If
                    End If
                End If

                If found Then
                    If getGeometry Then
                        Dim vertices As Double() = Nothing
                        Dim indices As Integer() = Nothing
                        Dim faces As Integer() = Nothing
                        Dim instanceIds As Integer() = Nothing
                        Dim vertexCount As Integer = 0
                        Dim indexCount As Integer = 0
                        Dim faceCount As Integer = 0
                        numberOfInstances = 0
                        ' If extraction fails, the overlap already classified is discarded: found
                        ' becomes False, the method returns False and spatialRelation is reset to
                        ' None. The mesh outputs are assigned only on success, so on failure they
                        ' keep the caller's values.
                        If Not TryGetGeometryArraysForOwlInstance(owlModel, b3d, includeNormals,
                                                                  vertexCount, indexCount, faceCount, numberOfInstances, vertices,
                                                                  indices, faces, instanceIds) Then
                            found = False
                        Else
                            numberOfVertices = vertexCount
                            numberOfIndices = indexCount
                            numberOfFaces = faceCount
                            instanceVertices = vertices
                            instanceIndices = indices
                            faceIndices = faces
                        End If
                    End If
                End If

            Catch ex As Exception

                ' Any exception from the kernel calls is swallowed and reported as no overlap,
                ' with relation None.
                found = False

            Finally

                ' Delete the temporary instance
                GeometryKernel.RemoveInstance(b3d)

            End Try
        End If

        If found Then
            Return True
        Else
            spatialRelation = SpatialRelationship.None
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tests the box extent along the axis where the normal has its largest absolute component, and
    ''' the extent must be strictly below tolerance.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function IsBoxThinAlongNormal(ByVal normal As Vector3, ByVal box As AxisAlignedBoundingBox, ByVal tolerance As Double) As Boolean
        ' Z is chosen only when it is strictly greater than both X and Y; otherwise X is compared
        ' with Y, and ties go to Y. E.g. (0.6, 0, 0.6) uses X, and a zero normal uses Y.
        If System.Math.Abs(normal.Z) > System.Math.Abs(normal.X) AndAlso System.Math.Abs(normal.Z) > System.Math.Abs(normal.Y) Then
            Return box.ZMax - box.ZMin < tolerance
        ElseIf System.Math.Abs(normal.X) > System.Math.Abs(normal.Y) Then
            Return box.XMax - box.XMin < tolerance
        Else
            Return box.YMax - box.YMin < tolerance
        End If
    End Function

#End Region

End Class

End Namespace
