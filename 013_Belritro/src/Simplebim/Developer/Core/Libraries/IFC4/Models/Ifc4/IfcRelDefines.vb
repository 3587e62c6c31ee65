' Serves as the abstract base for the defines relationships and passes its row constructor and its
' flag constructor straight to IfcRelationship.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public MustInherit Class IfcRelDefines
  Inherits IfcRelationship

#Region "Constructors"
  Protected Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Protected Sub New(ByVal dummy As Boolean)
    MyBase.New(dummy)
  End Sub
#End Region

End Class
End Namespace
