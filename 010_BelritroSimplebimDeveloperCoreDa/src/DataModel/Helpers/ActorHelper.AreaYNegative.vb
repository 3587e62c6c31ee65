' Totals the area of the surfaces that a Y-negative surface lookup returns for a parent actor held
' by this partial helper class. The constructor stores one actor in every actor field the class
' uses. GetAreaYNegative checks its inputs, passes its filter arguments straight to
' GetYNegativeSurfaces, and adds up each surface's GetArea value.
Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region "Constants"

        ''' <summary>
        ''' DO NOT CHANGE THESE!
        ''' </summary>
        Private Const TRANSFORMED As Long = &H1
        ''' <summary>
        ''' These flags, with TRANSFORMED, are distinct powers of two, from &amp;H1 to &amp;H8000,
        ''' so they can be joined with Or and tested with And without overlapping.
        ''' </summary>
        Private Const EQUAL_TO As Long = &H2
        Private Const NOT_EQUAL_TO As Long = &H4
        Private Const ALL_POSITIVES As Long = &H8
        Private Const ALL_NEGATIVES As Long = &H10
        Private Const ALL_ZEROS As Long = &H20
        Private Const ALL_X_AXIS_ORIENTED As Long = &H40
        Private Const ALL_Y_AXIS_ORIENTED As Long = &H80
        Private Const ALL_Z_AXIS_ORIENTED As Long = &H100
        Private Const ALL_NON_X_AXIS_ORIENTED As Long = &H200
        Private Const ALL_NON_Y_AXIS_ORIENTED As Long = &H400
        Private Const ALL_NON_Z_AXIS_ORIENTED As Long = &H800
        Private Const IGNORE_CASE As Long = &H1000
        Private Const TOP_MOST As Long = &H2000
        Private Const BOTTOM_MOST As Long = &H4000
        Private Const BACK_MOST As Long = &H8000

        Private Const ANGLE_EPSILON As Double = 0.1

        ''' <summary>
        ''' These direction codes are consecutive integers, not bits, so they must not be combined:
        ''' 1 Or 2 gives 3, which is Y_POSITIVE.
        ''' </summary>
        Private Const NONE As Long = 0
        Private Const X_POSITIVE As Long = 1
        Private Const X_NEGATIVE As Long = 2
        Private Const Y_POSITIVE As Long = 3
        Private Const Y_NEGATIVE As Long = 4
        Private Const Z_POSITIVE As Long = 5
        Private Const Z_NEGATIVE As Long = 6
        Private Const ALL_DIRECTIONS As Long = 7

#End Region

#Region "Variables"

        Private _parentActor As ReferenceGeometry.Actor3D

#End Region

#Region "Constructor"

        Friend Sub New(ByVal parentActor As ReferenceGeometry.Actor3D)

            _parentActor = parentActor
            ' The other pieces of this class read the same actor through their own fields.
            mParentActor = parentActor
            mActor = parentActor
            m_actor = parentActor
            _actor = parentActor
            _actor3d = parentActor

        End Sub


#End Region

#Region "Methods"




        Public Function GetAreaYNegative(ByVal transformed As Boolean, ByVal geometryName As String, ByVal angle As Double, ByVal equal As Boolean) As Double

            Dim area As Double

            Dim surfaces As List(Of ReferenceGeometry.Surface)

            ' Exit Function returns the Double default, so a missing actor or an empty geometry
            ' name yields an area of 0.
            If _parentActor Is Nothing Then Exit Function
            If String.IsNullOrEmpty(geometryName) Then Exit Function

            surfaces = GetYNegativeSurfaces(transformed, geometryName, angle, equal)

            ' If the lookup returns an empty list, the loop never runs and the result stays 0.
            For Each surface In surfaces

                area += surface.GetArea()

            Next

            Return area

        End Function








#End Region

    End Class

End Namespace
