' Abstract IfcObject subtype whose two protected constructors pass the row, or the Boolean flag,
' directly to IfcObject.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public MustInherit Class IfcResource
		Inherits IfcObject

		Protected Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

	End Class

End Namespace
