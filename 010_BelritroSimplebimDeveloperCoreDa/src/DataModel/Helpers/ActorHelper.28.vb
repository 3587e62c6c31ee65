Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Security.Cryptography.X509Certificates
Imports Infragistics
Imports System.Drawing.Imaging
Imports System.Reflection.Emit
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Infragistics.Calculations
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports System.ComponentModel.Design

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

        Private Class PolygonWithHoles
            Friend OuterBoundary As Object
            Friend InnerBoundaries As List(Of Double())

            ''' <summary>
            ''' The boundary array is stored by reference, not copied, so later changes to the
            ''' caller's array show through OuterBoundary.
            ''' </summary>
            Public Sub New(boundary As Double())
                OuterBoundary = boundary
                ' Holes start as an empty list, never Nothing, so callers can add to it without a
                ' check.
                InnerBoundaries = New List(Of Double())
            End Sub
        End Class

        Enum Axis
            XPositive
            XNegative
            YPositive
            YNegative
            ZPositive
            ZNegative
        End Enum

        Public Enum BooleanOperationType
            Union
            Difference
            InverseDifference
            Intersection
        End Enum

        Public Enum ClippingPlanesCheckType
            ''' <summary>
            ''' As the first member, none has value 0 and is what an unset field of this type holds.
            ''' </summary>
            none
            shortestXY
            longestXY
            XY
            Z
        End Enum

    End Class

End Namespace
