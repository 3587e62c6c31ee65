Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper

#Region "Geometry"

#Region "Plane related functions"


        ''' <summary>
        ''' Same chain as the overload above, but the mirror-plane flag is set to type on every
        ''' clipping element. New instances are appended to the caller's lists, so both lists must
        ''' already exist and their earlier contents stay.
        ''' </summary>
        Public Shared Function TryClippingOperations(owlModel As Long, instance As Long, planes As List(Of Plane3D), type As Long, clippingInstancesList As List(Of Long), planeInstancesList As List(Of Long), ByRef mainClippingInstance As Long) As Boolean
            ' A zero model or instance returns False before anything is created, so the caller's
            ' lists and mainClippingInstance stay as they were.
            If owlModel = 0 OrElse instance = 0 Then Return False
            Dim currentInstance As Long = instance
            ' The class and property handles are looked up once, before the loop, and reused for
            ' every plane.
            Dim clippingElementClass As Long = GeometryKernel.GetClassByName(owlModel, EncodeName(cClippingElementClass))
            Dim planeClass As Long = GeometryKernel.GetClassByName(owlModel, EncodeName(cPlaneClass))
            Dim normalXProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalXProperty))
            Dim normalYProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalYProperty))
            Dim normalZProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cNormalZProperty))
            Dim distanceProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cDistanceFromOriginProperty))
            Dim clippingPlaneProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cClippingPlaneProperty))
            Dim geometryInstanceProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cGeometryInstanceProperty))
            Dim mirrorPlaneFlagProperty As Long = GeometryKernel.GetPropertyByName(owlModel, EncodeName(cMirrorPlaneFlagProperty))
            ' isFirstCuttingPlane decides what the first clipping element wraps, and
            ' previousClippingInstance holds the newest element so far, starting at 0.
            Dim isFirstCuttingPlane As Boolean = True
            Dim previousClippingInstance As Long = 0

            For Each plane As Plane3D In planes
                Dim planeVector As Vector3 = plane.PlaneVector
                Dim planePoint As Vector3 = plane.PlanePoint
                ' This is d in the plane equation n.x + d = 0; a normal (1,0,0) through (3,2,7)
                ' gives -3, since only the X term is nonzero.
                Dim distanceFromOrigin As Double = (-planeVector.mX * planePoint.mX - planeVector.mY * planePoint.mY - planeVector.mZ * planePoint.mZ)
                ' Each plane instance is appended to the caller's list as soon as it is created,
                ' before its properties are set.
                Dim planeInstance As Long = GeometryKernel.CreateInstance(planeClass, String.Empty)
                planeInstancesList.Add(planeInstance)
                ' Each value is boxed with CObj and passed through GetValuePointer with a count of
                ' 1.
                GeometryKernel.SetDataTypeProperty(planeInstance, normalXProperty, GetValuePointer(CObj(planeVector.mX)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalYProperty, GetValuePointer(CObj(planeVector.mY)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, normalZProperty, GetValuePointer(CObj(planeVector.mZ)), 1)
                GeometryKernel.SetDataTypeProperty(planeInstance, distanceProperty, GetValuePointer(CObj(distanceFromOrigin)), 1)
                Dim planeArray(1) As Long
                planeArray(0) = planeInstance

                ' Every clipping element is appended to clippingInstancesList, so after the loop
                ' that list holds one new entry per plane, in plane order.
                Dim clippingInstance As Long = GeometryKernel.CreateInstance(clippingElementClass, String.Empty)
                clippingInstancesList.Add(clippingInstance)
                Dim currentInstanceArray(0) As Long
                ' The first element wraps the original instance and each later one wraps the
                ' element before it, so planes A then B give clip(B, clip(A, instance)) and the
                ' planes apply in list order.
                If isFirstCuttingPlane Then
                    currentInstanceArray(0) = currentInstance
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, geometryInstanceProperty, currentInstanceArray, 1)
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, clippingPlaneProperty, planeArray, 1)
                    ' The same type value is written to every element in the chain.
                    GeometryKernel.SetDataTypeProperty(clippingInstance, mirrorPlaneFlagProperty, GetValuePointer(CObj(type)), 1)
                    isFirstCuttingPlane = False
                Else
                    ' The two branches differ only in the wrapped instance; the plane and the
                    ' mirror flag are set the same way.
                    currentInstanceArray(0) = previousClippingInstance
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, geometryInstanceProperty, currentInstanceArray, 1)
                    GeometryKernel.SetObjectTypeProperty(clippingInstance, clippingPlaneProperty, planeArray, 1)
                    GeometryKernel.SetDataTypeProperty(clippingInstance, mirrorPlaneFlagProperty, GetValuePointer(CObj(type)), 1)
                End If
                ' The next plane wraps this element, so the newest element is always the outermost
                ' one.
                previousClippingInstance = clippingInstance
            Next
            ' The outermost element is the result; with an empty planes list the loop never runs,
            ' so this is 0 while True is still returned.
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
            ' TryClippingOperations fills both lists and mainClippingInstance, which reach the
            ' caller through the ByRef parameters.
            If TryClippingOperations(owlModel, instance, planes, type, clippingInstancesList, planeInstancesList, mainClippingInstance) Then
                ' These ids start at 0 and are passed to CalculateInstance; their values are not
                ' read again here.
                Dim lOutID As Long = 0
                Dim lBoundaryID As Long = 0
                Dim lAreaID As Long = 0
                ' The clipped result is calculated before its area is read from the last element
                ' in the chain.
                GeometryKernel.CalculateInstance(mainClippingInstance, lOutID, lBoundaryID, lAreaID)
                ' The area is read with IntPtr.Zero for both pointer arguments.
                ReturnValue = GeometryKernel.GetArea(mainClippingInstance, IntPtr.Zero, IntPtr.Zero)
            End If
            ' ReturnValue is never assigned when the chain is not built, so it stays at its
            ' default of 0.
            Return ReturnValue
        End Function

#End Region

#Region "AABB related functions"




        ''' <summary>
        ''' Widens the running bounds to include (X, Y, Z). The bounds must start inverted, as in
        ''' GetTransformedAABB, or a point inside the start range leaves them unchanged.
        ''' </summary>
        Public Shared Sub CheckBounds(ByRef XMin As Double, ByRef YMin As Double, ByRef ZMin As Double, ByRef XMax As Double, ByRef YMax As Double,
                                      ByRef ZMax As Double, X As Double, Y As Double, Z As Double)
            ' Each axis is compared on its own, and the min and max checks are not exclusive, so
            ' with inverted start bounds the first point (1,2,3) sets both the mins and the maxes
            ' to 1, 2 and 3.
            If XMin > X Then XMin = X
            If YMin > Y Then YMin = Y
            If ZMin > Z Then ZMin = Z

            ' A later point (0,5,3) then lowers XMin to 0 and raises YMax to 5, and the Z bounds
            ' stay at 3.
            If XMax < X Then XMax = X
            If YMax < Y Then YMax = Y
            If ZMax < Z Then ZMax = Z
        End Sub

        ''' <summary>
        ''' Same widening on points. minPoint and maxPoint must start inverted for the first point
        ''' to set them.
        ''' </summary>
        Public Shared Sub CheckBounds(point As Vector3, ByRef minPoint As Vector3, ByRef maxPoint As Vector3)
            ' minPoint and maxPoint are ByRef, so the changed components reach the caller's
            ' variables.
            If minPoint.X > point.X Then minPoint.X = point.X
            If minPoint.Y > point.Y Then minPoint.Y = point.Y
            If minPoint.Z > point.Z Then minPoint.Z = point.Z

            ' The max checks run even when a min was just changed, so a single point can move both
            ' ends of an axis.
            If maxPoint.X < point.X Then maxPoint.X = point.X
            If maxPoint.Y < point.Y Then maxPoint.Y = point.Y
            If maxPoint.Z < point.Z Then maxPoint.Z = point.Z
        End Sub

#End Region

#End Region

    End Class
End Namespace
