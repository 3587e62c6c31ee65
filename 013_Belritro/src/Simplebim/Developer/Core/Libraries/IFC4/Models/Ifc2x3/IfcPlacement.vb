' Abstract base for placements, exposing one Location reference that is resolved from the
' referenced row into a wrapper. Subclasses build it either from an existing row or through the
' protected Boolean constructor used for empty instances.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public MustInherit Class IfcPlacement
        Inherits IfcGeometricRepresentationItem

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property Location As IfcCartesianPoint
            Get
                ' The factory result is type-checked, so a missing reference and a row that wraps
                ' as something other than IfcCartesianPoint both give Nothing.
                Dim w = Factory.GetWrapper(GetReferencedRow(IfcPlacement.PropDefLocation))
                If w IsNot Nothing AndAlso TypeOf w Is IfcCartesianPoint Then Return CType(w, IfcCartesianPoint)
                Return Nothing
            End Get
            Set(value As IfcCartesianPoint)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(IfcPlacement.PropDefLocation, value.Row)
            End Set
        End Property

    End Class
End Namespace
