' Abstract pass-through layer over IfcRoot that adds no attributes; its constructors hand the row
' or the dummy flag to the base.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public MustInherit Class IfcObjectDefinition : Inherits IfcRoot

    Protected Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

  End Class

End Namespace
