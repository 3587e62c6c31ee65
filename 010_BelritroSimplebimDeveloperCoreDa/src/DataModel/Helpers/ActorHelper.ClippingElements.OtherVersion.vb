
' Members of ActorHelper.OverlappingAABBs.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' For each plane in validPlanes, in list order, this creates one plane instance and one CSG
    ''' element, and links the elements into a chain. With an empty validPlanes it creates nothing
    ''' and leaves lastCSGElement as passed in.
    ''' </summary>
    Private Shared Sub AddBooleanOperationElementToClipping(owlModel As Int64, coCSGElement As Int64, ByRef lastCSGElement As Int64, allPlaneInstances As List(Of Int64), allClippingInstances As List(Of Int64), validPlanes As List(Of Geometry.Plane3D))

        Dim diCSGElementClass As Int64 = GeometryKernel.GetClassByName(owlModel, GCE.GetConstant(GCE.Constants.coCSGElement))
        Dim coPlaneClass As Int64 = GeometryKernel.GetClassByName(owlModel, GCE.GetConstant(GCE.Constants.Plane))
        Dim dtpPlaneVectorX As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.diPlaneVectorX))
        Dim dtpPlaneVectorY As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.diPlaneVectorY))
        Dim dtpPlaneVectorZ As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.diPlaneVectorZ))
        Dim dtpPlanePoint As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.diPlanePoint))
        Dim optObjectType As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.optObjectType))
        Dim optItemList As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.optItemList))

        ' Only the first element of the chain points at coCSGElement. Each later element points at
        ' the element created in the previous iteration.
        Dim firstClippingElement As Boolean = True
        For Each plane As Geometry.Plane3D In validPlanes
            Dim coPlaneList(1) As Int64

            'calculate instance data
            Dim vec As Core.Math.Double.Vector3 = plane.PlaneVector
            Dim point As Core.Math.Double.Vector3 = plane.PlanePoint
            ' This is the plane offset d = -(n·p), so the plane reads n·x + d = 0. For example,
            ' vector (0,0,1) with point (0,0,5) gives d = -5.
            Dim dVectorSum As Double = -vec.mX * point.mX - vec.mY * point.mY - vec.mZ * point.mZ

            'create planes
            Dim coPlane As Int64
            coPlane = GeometryKernel.CreateInstance(coPlaneClass)
            ' Every plane handle created here is appended, so the caller holds all of them after
            ' the call.
            allPlaneInstances.Add(coPlane)

            GeometryKernel.SetDataTypeProperty(coPlane, dtpPlaneVectorX, vec.mX)
            GeometryKernel.SetDataTypeProperty(coPlane, dtpPlaneVectorY, vec.mY)
            GeometryKernel.SetDataTypeProperty(coPlane, dtpPlaneVectorZ, vec.mZ)
            ' The offset d, not the point coordinates, is written to this property.
            GeometryKernel.SetDataTypeProperty(coPlane, dtpPlanePoint, dVectorSum)
            coPlaneList(0) = coPlane

            Dim currentClipping As Int64
            currentClipping = GeometryKernel.CreateInstance(diCSGElementClass)
            ' Clipping handles are collected separately from plane handles, in creation order.
            allClippingInstances.Add(currentClipping)

            Dim coNextClipping As Int64()
            ReDim coNextClipping(0)

            ' Both branches set the same two properties. They differ only in which element goes
            ' into the item list: coCSGElement the first time, and the previous chain element
            ' afterwards.
            If firstClippingElement Then
                coNextClipping(0) = coCSGElement
                GeometryKernel.SetObjectTypeProperty(currentClipping, optItemList, coNextClipping)
                GeometryKernel.SetObjectTypeProperty(currentClipping, optObjectType, coPlaneList)

                firstClippingElement = False
            Else
                'first parameter here
                coNextClipping(0) = lastCSGElement
                GeometryKernel.SetObjectTypeProperty(currentClipping, optItemList, coNextClipping)
                GeometryKernel.SetObjectTypeProperty(currentClipping, optObjectType, coPlaneList)
            End If
            ' Because lastCSGElement is ByRef, it ends up holding the last element created, which
            ' is the head of the chain. The next iteration uses it as its predecessor.
            lastCSGElement = currentClipping
        Next
    End Sub

    ''' <summary>
    ''' This overload builds a single CSG element. Its item list holds coClipping, its next-element
    ''' property holds coCSGElement, and its operation type is set from operationtype. The new
    ''' element becomes lastCSGElement.
    ''' </summary>
    Private Shared Sub AddBooleanOperationElementToClipping(owlModel As Int64, coClipping As Int64, coCSGElement As Int64, operationtype As BooleanOperationType, ByRef lastCSGElement As Int64, allPlaneInstances As List(Of Int64))

        Dim diCSGElementClass As Int64 = GeometryKernel.GetClassByName(owlModel, GCE.GetConstant(GCE.Constants.diCSGElement))
        Dim optItemList As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.optItemList))
        Dim optNextCSGElement As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.optNextCSGElement))
        Dim dtpBooleanOperationType As Int64 = GeometryKernel.GetPropertyByName(owlModel, GCE.GetConstant(GCE.Constants.diBooleanOperationType))

        Dim currentClipping As Int64
        currentClipping = GeometryKernel.CreateInstance(diCSGElementClass)
        Dim coCurrentCSG As Int64()
        ReDim coCurrentCSG(0)
        coCurrentCSG(0) = coClipping
        Dim coNextCSG As Int64()
        ReDim coNextCSG(0)
        coNextCSG(0) = coCSGElement

        GeometryKernel.SetObjectTypeProperty(currentClipping, optItemList, coCurrentCSG)
        GeometryKernel.SetObjectTypeProperty(currentClipping, optNextCSGElement, coNextCSG)
        ' The enum is passed as its numeric Long value.
        GeometryKernel.SetDataTypeProperty(currentClipping, dtpBooleanOperationType, CLng(operationtype))
        lastCSGElement = currentClipping
        ' Here the new CSG element is added to allPlaneInstances, not to a separate clipping list.
        allPlaneInstances.Add(lastCSGElement)
    End Sub

End Class
End Namespace
