' Holds one polygon as an outer boundary plus a list of hole boundaries, each a Double array; the
' constructor sets the outer boundary and starts with no holes, which callers add afterwards.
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
            ''' <summary>
            ''' Declared As Object but assigned a Double() by the constructor, so readers must cast
            ''' it back.
            ''' </summary>
            Friend OuterBoundary As Object
            Friend InnerBoundaries As List(Of Double())

            Public Sub New(boundary As Double())
                OuterBoundary = boundary
                ' Starts as an empty list rather than Nothing, so holes can be appended right
                ' away.
                InnerBoundaries = New List(Of Double())
            End Sub
        End Class


    End Class

End Namespace
