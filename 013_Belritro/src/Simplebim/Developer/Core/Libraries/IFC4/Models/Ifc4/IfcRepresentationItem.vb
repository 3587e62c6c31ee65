' Abstract base with no fields of its own; it is the element type of IfcRepresentation.Items and
' the TryCast target that filters that list.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcRepresentationItem
        Inherits Ifc4Base

#Region "Constructors"

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub

#End Region

    End Class

End Namespace
