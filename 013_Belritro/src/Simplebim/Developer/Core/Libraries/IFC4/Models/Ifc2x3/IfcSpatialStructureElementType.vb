' Abstract type base with no properties of its own; it forwards the row or dummy-flag constructor
' to IfcElementType for subclasses such as IfcSpaceType.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public MustInherit Class IfcSpatialStructureElementType
        Inherits IfcElementType

#Region "Entity Property"

#End Region

        Protected Sub New(row As DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class
End Namespace
