' Wraps boundary curves, a composite curve on a surface that adds no attributes, as DataCube rows;
' the model constructor binds the table found under a fixed key.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcBoundaryCurve
        Inherits IfcCompositeCurveOnSurface

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Kept for derived classes so they can skip binding this class's table.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(472042)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
