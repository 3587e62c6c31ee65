' Abstract base for representation items that either forwards a row to Ifc2x3Base or, with the
' Boolean constructor, sets nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public MustInherit Class IfcRepresentationItem
		Inherits Ifc2x3Base

		Protected Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
		End Sub

	End Class

End Namespace
