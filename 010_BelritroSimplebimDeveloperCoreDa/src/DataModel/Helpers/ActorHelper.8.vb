Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper

#Region "Geometry"

#Region "Plane related functions"

        ''' <summary>
        ''' Cuts the instance with each plane in list order and returns the chain through the ByRef
        ''' arguments. The lists are built locally and handed back only after the loop, so any lists
        ''' the caller passed in are replaced, not appended to.
        ''' </summary>
        Public Shared Function TryClippingOperations(owlModel As Long, instance As Long, planes As List(Of Plane3D), ByRef clippingInstancesList As List(Of Long), ByRef planeInstancesList As List(Of Long), ByRef mainClippingInstance As Long) As Boolean
            ' With a zero model or instance, nothing is created and the ByRef arguments keep their
            ' incoming values.
            If owlModel = 0 OrElse instance = 0 Then Return False
            Dim currentInstance As Long = instance
            Dim clippingElementClass As Long = GeometryKernel.GetClassByName(owlModel, EncodeName(cClippingElementClass))
            Dim planeClass As Long = GeometryKernel.GetClassByName(owlModel, EncodeName(cPlaneClass))
            Dim normalXProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalXProperty))
            Dim normalYProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalYProperty))
            Dim normalZProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalZProperty))
            Dim distanceProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cDistanceFromOriginProperty))
            Dim clippingPlaneProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cClippingPlaneProperty))
            Dim geometryInstanceProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cGeometryInstanceProperty))
            Dim isFirstCuttingPlane As Boolean = True
            Dim previousClippingInstance As Long = 0
            Dim planeInstancesListLocal As New List(Of Long)
            Dim clippingInstancesListLocal As New List(Of Long)

            For Each plane As Plane3D In planes
                Dim planeVector As Vector3 = plane.PlaneVector
                Dim planePoint As Vector3 = plane.PlanePoint
                ' This is d in the plane equation n·x + d = 0. For example, normal (0,0,1) through
                ' point (0,0,3) gives d = -3.
                Dim distanceFromOrigin As Double = (-planeVector.mX * planePoint.mX - planeVector.mY * planePoint.mY - planeVector.mZ * planePoint.mZ)
                Dim planeInstance As Long = GeometryKernel.CreateInstance(planeClass, String.Empty)
                planeInstancesListLocal.Add(planeInstance)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalXProperty, GetValuePointer(CObj(planeVector.mX)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalYProperty, GetValuePointer(CObj(planeVector.mY)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalZProperty, GetValuePointer(CObj(planeVector.mZ)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, distanceProperty, GetValuePointer(CObj(distanceFromOrigin)), 1)
                Dim clippingInstance As Long = GeometryKernel.CreateInstance(clippingElementClass, String.Empty)
                clippingInstancesListLocal.Add(clippingInstance)
                ' Only the first slot is filled, and the kernel is told the count is 1, so only
                ' that slot is passed on.
                Dim planeArray(1) As Long
                planeArray(0) = planeInstance

                Dim currentInstanceArray(0) As Long
                ' The first clipping element cuts the source instance. Each later one cuts the
                ' previous clipping element, so the last element in the chain carries every cut.
                If isFirstCuttingPlane Then
                    currentInstanceArray(0) = currentInstance
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, geometryInstanceProperty, currentInstanceArray, 1)
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, clippingPlaneProperty, planeArray, 1)
                    isFirstCuttingPlane = False
                Else
                    currentInstanceArray(0) = previousClippingInstance
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, geometryInstanceProperty, currentInstanceArray, 1)
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, clippingPlaneProperty, planeArray, 1)
                End If
                previousClippingInstance = clippingInstance
            Next
            ' With an empty plane list nothing is created, this stays 0, and the function still
            ' returns True.
            mainClippingInstance = previousClippingInstance
            planeInstancesList = planeInstancesListLocal
            clippingInstancesList = clippingInstancesListLocal

            Return True
        End Function

        ''' <summary>
        ''' Same chain as the overload above, but the mirror-plane flag is set to type on every
        ''' clipping element. New instances are appended to the caller's lists, so both lists must
        ''' already exist and their earlier contents stay.
        ''' </summary>
        Public Shared Function TryClippingOperations(owlModel As Long, instance As Long, planes As List(Of Plane3D), type As Long, clippingInstancesList As List(Of Long), planeInstancesList As List(Of Long), ByRef mainClippingInstance As Long) As Boolean
            If owlModel = 0 OrElse instance = 0 Then Return False
            Dim currentInstance As Long = instance
            Dim clippingElementClass As Long = GeometryKernel.GetClassByName(owlModel, EncodeName(cClippingElementClass))
            Dim planeClass As Long = GeometryKernel.GetClassByName(owlModel, EncodeName(cPlaneClass))
            Dim normalXProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalXProperty))
            Dim normalYProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalYProperty))
            Dim normalZProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalZProperty))
            Dim distanceProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cDistanceFromOriginProperty))
            Dim clippingPlaneProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cClippingPlaneProperty))
            Dim geometryInstanceProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cGeometryInstanceProperty))
            Dim mirrorPlaneFlagProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cMirrorPlaneFlagProperty))
            Dim isFirstCuttingPlane As Boolean = True
            Dim previousClippingInstance As Long = 0

            For Each plane As Plane3D In planes
                Dim planeVector As Vector3 = plane.PlaneVector
                Dim planePoint As Vector3 = plane.PlanePoint
                Dim distanceFromOrigin As Double = (-planeVector.mX * planePoint.mX - planeVector.mY * planePoint.mY - planeVector.mZ * planePoint.mZ)
                Dim planeInstance As Long = GeometryKernel.CreateInstance(planeClass, String.Empty)
                planeInstancesList.Add(planeInstance)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalXProperty, GetValuePointer(CObj(planeVector.mX)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalYProperty, GetValuePointer(CObj(planeVector.mY)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalZProperty, GetValuePointer(CObj(planeVector.mZ)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, distanceProperty, GetValuePointer(CObj(distanceFromOrigin)), 1)
                Dim planeArray(1) As Long
                planeArray(0) = planeInstance

                Dim clippingInstance As Long = GeometryKernel.CreateInstance(clippingElementClass, String.Empty)
                clippingInstancesList.Add(clippingInstance)
                Dim currentInstanceArray(0) As Long
                If isFirstCuttingPlane Then
                    currentInstanceArray(0) = currentInstance
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, geometryInstanceProperty, currentInstanceArray, 1)
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, clippingPlaneProperty, planeArray, 1)
                    GeometryKernel.SetDataTypeProperty(clippingInstance, mirrorPlaneFlagProperty, GetValuePointer(CObj(type)), 1)
                    isFirstCuttingPlane = False
                Else
                    currentInstanceArray(0) = previousClippingInstance
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, geometryInstanceProperty, currentInstanceArray, 1)
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, clippingPlaneProperty, planeArray, 1)
                    GeometryKernel.SetDataTypeProperty(clippingInstance, mirrorPlaneFlagProperty, GetValuePointer(CObj(type)), 1)
                End If
                previousClippingInstance = clippingInstance
            Next
            mainClippingInstance = previousClippingInstance
            Return True
        End Function

        ''' <summary>
        ''' Returns 0 when the clipping chain is not built (zero model or instance). The lists are
        ''' only appended to, so callers must pass existing lists.
        ''' </summary>
        Public Shared Function GetAreaForClipPlane(owlModel As Long, instance As Long, planes As List(Of Plane3D), type As Long _
                                                   , ByRef clippingInstancesList As List(Of Long), ByRef planeInstancesList As List(Of Long), ByRef mainClippingInstance As Long) As Double
            Dim ReturnValue As Double
            If TryClippingOperations(owlModel, instance, planes, type, clippingInstancesList, planeInstancesList, mainClippingInstance) Then
                Dim lOutID As Long = 0
                Dim lBoundaryID As Long = 0
                Dim lAreaID As Long = 0
                ' The clipped result is calculated before its area is read from the last element
                ' in the chain.
                GeometryKernel.CalculateInstance(mainClippingInstance, lOutID, lBoundaryID, lAreaID)
                ReturnValue = GeometryKernel.GetInstanceArea(mainClippingInstance, IntPtr.Zero, IntPtr.Zero)
            End If
            Return ReturnValue
        End Function

#End Region

#Region "AABB related functions"

        ''' <summary>
        ''' The tolerance shrinks AABB1 on every side before the test. A positive tolerance needs a
        ''' deeper overlap; a negative one accepts a small gap. Example: X ranges 0..10 and 10..20
        ''' with tolerance 0 overlap only when borderIncluded is True. With tolerance 0.5 they never
        ''' overlap.
        ''' </summary>
        Public Shared Function AreOverlappingAABBs(AABB1 As AxisAlignedBoundingBox, AABB2 As AxisAlignedBoundingBox, borderIncluded As Boolean, tolerance As Double) As Boolean
            ' Strict comparisons here, so boxes that only touch still count as overlapping.
            If borderIncluded Then
                If AABB1.XMin + tolerance > AABB2.XMax OrElse AABB1.XMax - tolerance < AABB2.XMin _
                    OrElse AABB1.YMin + tolerance > AABB2.YMax OrElse AABB1.YMax - tolerance < AABB2.YMin _
                    OrElse AABB1.ZMin + tolerance > AABB2.ZMax OrElse AABB1.ZMax - tolerance < AABB2.ZMin Then
                    Return False
                End If
            Else
                ' Non-strict comparisons, so touching faces count as separated.
                If AABB1.XMin + tolerance >= AABB2.XMax OrElse AABB1.XMax - tolerance <= AABB2.XMin _
                    OrElse AABB1.YMin + tolerance >= AABB2.YMax OrElse AABB1.YMax - tolerance <= AABB2.YMin _
                    OrElse AABB1.ZMin + tolerance >= AABB2.ZMax OrElse AABB1.ZMax - tolerance <= AABB2.ZMin Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Same rule as AreOverlappingAABBs, but Z is ignored, so boxes at different heights can
        ''' still overlap.
        ''' </summary>
        Public Shared Function AreOverlappingAABBsIn2D(AABB1 As AxisAlignedBoundingBox, AABB2 As AxisAlignedBoundingBox, borderIncluded As Boolean, tolerance As Double) As Boolean
            If borderIncluded Then
                If AABB1.XMin + tolerance > AABB2.XMax OrElse AABB1.XMax - tolerance < AABB2.XMin _
                    OrElse AABB1.YMin + tolerance > AABB2.YMax OrElse AABB1.YMax - tolerance < AABB2.YMin Then
                    Return False
                End If
            Else
                If AABB1.XMin + tolerance >= AABB2.XMax OrElse AABB1.XMax - tolerance <= AABB2.XMin _
                    OrElse AABB1.YMin + tolerance >= AABB2.YMax OrElse AABB1.YMax - tolerance <= AABB2.YMin Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' All eight corners are transformed because a rotation can move any corner to an extreme.
        ''' The result bounds the transformed box, so it can be larger than the tightest box around
        ''' the rotated geometry.
        ''' </summary>
        Public Shared Function GetTransformedAABB(transformationMatrix As Matrix4, AABB As AxisAlignedBoundingBox) As AxisAlignedBoundingBox
            Dim points(7) As Vector3

            points(0) = New Vector3(AABB.XMin, AABB.YMin, AABB.ZMin)
            points(1) = New Vector3(AABB.XMin, AABB.YMax, AABB.ZMin)
            points(2) = New Vector3(AABB.XMax, AABB.YMax, AABB.ZMin)
            points(3) = New Vector3(AABB.XMax, AABB.YMin, AABB.ZMin)

            points(4) = New Vector3(AABB.XMin, AABB.YMin, AABB.ZMax)
            points(5) = New Vector3(AABB.XMin, AABB.YMax, AABB.ZMax)
            points(6) = New Vector3(AABB.XMax, AABB.YMax, AABB.ZMax)
            points(7) = New Vector3(AABB.XMax, AABB.YMin, AABB.ZMax)

            ' Start from the opposite extremes so the first corner sets every bound.
            Dim XMin = Double.MaxValue
            Dim YMin = Double.MaxValue
            Dim ZMin = Double.MaxValue

            ' Double.MinValue is the most negative Double, not the smallest positive one, so any
            ' real coordinate replaces it.
            Dim XMax = Double.MinValue
            Dim YMax = Double.MinValue
            Dim ZMax = Double.MinValue

            For i = 0 To 7
                Dim result As Vector3 = points(i) * transformationMatrix
                CheckBounds(XMin, YMin, ZMin, XMax, YMax, ZMax, result.X, result.Y, result.Z)
            Next

            Return New AxisAlignedBoundingBox(XMin, YMin, ZMin, XMax, YMax, ZMax)
        End Function

        ''' <summary>
        ''' Widens the running bounds to include (X, Y, Z). The bounds must start inverted, as in
        ''' GetTransformedAABB, or a point inside the start range leaves them unchanged.
        ''' </summary>
        Public Shared Sub CheckBounds(ByRef XMin As Double, ByRef YMin As Double, ByRef ZMin As Double, ByRef XMax As Double, ByRef YMax As Double,
                                      ByRef ZMax As Double, X As Double, Y As Double, Z As Double)
            If XMin > X Then XMin = X
            If YMin > Y Then YMin = Y
            If ZMin > Z Then ZMin = Z

            If XMax < X Then XMax = X
            If YMax < Y Then YMax = Y
            If ZMax < Z Then ZMax = Z
        End Sub

        ''' <summary>
        ''' Same widening on points. minPoint and maxPoint must start inverted for the first point
        ''' to set them.
        ''' </summary>
        Public Shared Sub CheckBounds(point As Vector3, ByRef minPoint As Vector3, ByRef maxPoint As Vector3)
            If minPoint.X > point.X Then minPoint.X = point.X
            If minPoint.Y > point.Y Then minPoint.Y = point.Y
            If minPoint.Z > point.Z Then minPoint.Z = point.Z

            If maxPoint.X < point.X Then maxPoint.X = point.X
            If maxPoint.Y < point.Y Then maxPoint.Y = point.Y
            If maxPoint.Z < point.Z Then maxPoint.Z = point.Z
        End Sub

#End Region

#End Region

    End Class
End Namespace
