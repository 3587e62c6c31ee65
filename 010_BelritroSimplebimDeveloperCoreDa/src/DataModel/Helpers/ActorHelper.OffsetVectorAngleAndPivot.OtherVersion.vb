' Reads a geometry instance's transformation parameters from the geometry kernel into ByRef
' outputs: an X offset, a vector, an angle and a pivot point. For each value, the code finds the
' instance's transformation instance, looks up the property by name in the instance's model, and
' reads that property's data value. Every vector and pivot component repeats this whole lookup
' chain on its own. The result is True once every value is read, or False for a zero handle.
Imports Belritro.simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Foundation.Helpers.Revit
Imports Belritro.simplebim.Foundation.Math.Double
Imports Belritro.simplebim.Foundation.Helpers

' Members of ActorHelper.BoxAndTransformation.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Calculates value of offsetX, vector, angle and pivot vars which  are the dimensions of tie Belt geometry instance
    ''' </summary>
    Public Shared Function TryCalculateOffsetVectorAngleAndPivot(instance As Long,
                                                          ByRef offsetX As Double,
                                                          ByRef vector As Vector3,
                                                          ByRef angle As Double,
                                                          ByRef pivot As Vector3
                                                          ) As Boolean

        ' VB converts the Long handle to Boolean: any non-zero handle counts as True, and 0 goes
        ' straight to Return False.
        If instance Then
            ' begin: transformations and scaling
            ' offset , vector, angle, pivot
            offsetX = GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.float3DOffsetX))
            ' The three components are read separately, in X, Y, Z order, matching the Vector3
            ' constructor arguments.
            vector = New Vector3(GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.float3DVectorX)),
                                             GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.float3DVectorY)),
                                             GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.float3DVectorZ)))
            ' The angle is stored exactly as the kernel returns it; no unit conversion happens
            ' here.
            angle = GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.angle))
            ' The pivot is read like the vector, one component and one full lookup at a time.
            pivot = New Vector3(GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.pivotPointX)),
                                GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.pivotPointY)),
                                GeometryKernel.GetDataTypeValue(GeometryTransformationHelper.GetTransformationInstance(instance), GeometryKernel.GetPropertyByName(GeometryKernel.GetOwlModelByInstance(instance), GeometryRepresentation.pivotPointZ)))
            ' end: transformations and scaling

            Return True
        End If
        ' Reached only for handle 0. offsetX, vector, angle and pivot then keep whatever values
        ' the caller passed in.
        Return False

    End Function

End Class
End Namespace
