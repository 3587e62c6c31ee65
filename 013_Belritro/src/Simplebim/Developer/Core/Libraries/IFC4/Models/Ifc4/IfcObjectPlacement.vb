' Abstract placement base over Ifc4Base with no attributes; its dummy-flag constructor ignores the
' flag and does nothing.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public MustInherit Class IfcObjectPlacement : Inherits Ifc4Base

    Protected Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
    End Sub

  End Class

End Namespace
