' Provides geometric checks for an actor's 3D shape and a helper that opens a geometry kernel
' model. The XY extent comes from the transformed axis-aligned bounding box of the shared _actor3d
' field, so that field must hold an actor before the call. The orientation tests compare a plane
' normal with a direction by the angle between them against a radian tolerance. The point test
' uses the signed distance from a plane, and model creation opens a kernel model and sets its face
' format.
Option Strict On
Option Explicit On

Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Decimator

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper
        ''' <summary>
        ''' Actor whose transformed bounding box GetAABBLongestXYVector measures.
        ''' </summary>
        Dim _actor3d As Actor3D

#Region "Verification"
        ''' <summary>
        ''' Returns the X, Y coordinate difference between longest vector of the bounding box
        ''' </summary>
        Public Function GetAABBLongestXYVector(transformationMatrix As Matrix4) As Vector3
            Dim boundingBox As AxisAlignedBoundingBox
            Dim firstVector As Vector3
            Dim secondVector As Vector3

            boundingBox = Me._actor3d.GetAABBTransformed(transformationMatrix)

            secondVector = New Vector3(boundingBox.XMax, boundingBox.YMax, 0.0)
            firstVector = New Vector3(boundingBox.XMin, boundingBox.YMin, 0.0)
            ' Z is zeroed, so only the planar diagonal remains; X 1..4 and Y 2..6 give (3, 4, 0).
            Return secondVector - firstVector
        End Function

        ''' <summary>
        ''' Returns value if the plane is right to given vector.
        ''' </summary>
        Public Function IsPlaneRightToVector(plane As Vector3, vector As Vector3, toleranceInRadians As Double) As Boolean
            Dim firstVector As Vector3
            Dim secondVector As Vector3

            firstVector = New Vector3(plane) 'normal

            secondVector = New Vector3(vector)

            Dim angle As Double = Vector3.AngleBetween(firstVector, secondVector)

            ' The comparison is inclusive, so an angle exactly equal to the tolerance still counts
            ' as aligned.
            If angle <= toleranceInRadians Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Returns value if the plane is parallel to given vector.
        ''' </summary>
        Public Function IsPlaneParallelToVector(plane As Vector3, vector As Vector3, toleranceInRadians As Double) As Boolean
            Dim firstVector As Vector3
            Dim secondVector As Vector3

            firstVector = New Vector3(plane) 'normal
            secondVector = New Vector3(vector)

            Dim angle As Double = Vector3.AngleBetween(firstVector, secondVector)

            ' For the same inputs, this always returns the opposite of IsPlaneRightToVector.
            If angle <= toleranceInRadians Then Return False

            Return True
        End Function


        Private Function IsPointIntersectingPlane(n As Vector3, d As Double, p As Vector3) As Boolean
            Dim denumirator As Double
            Dim t As Double

            denumirator = System.Math.Sqrt(n.X * n.X + n.Y * n.Y + n.Z * n.Z)
            ' Dividing by the normal's length turns the plane value into a distance, for example
            ' n=(0,0,2), d=-2, p=(0,0,3) gives (6-2)/2 = 2. A zero-length n gives NaN, which fails
            ' the test below, so the method returns True.
            t = (n.X * p.X + n.Y * p.Y + n.Z * p.Z + d) / denumirator
            If t < 0 Then Return False

            Return True
        End Function

#End Region

#Region "Boolean"


#End Region

#Region "OWL model"
        ''' <summary>
        ''' Tries to create an OWL model.
        ''' </summary>
        Public Shared Function TryCreateOwlModel(useFaces As Boolean, ByRef owlModel As Int64) As Boolean
            'Open model
            owlModel = GeometryKernel.OpenModel(IntPtr.Zero)

            If useFaces Then
                SetFormatForOwlModelWithConceptualFaces(owlModel, True)
            Else
                SetFormatForOwlModelWithConceptualFaces(owlModel, True)
            End If

            ' A zero handle from OpenModel means no model was opened.
            If owlModel = 0 Then
                Return False
            End If

            Return True
        End Function



#End Region

    End Class

End Namespace
