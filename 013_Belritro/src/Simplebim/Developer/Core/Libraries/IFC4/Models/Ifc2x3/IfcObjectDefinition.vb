' Abstract layer between IfcRoot and the object wrappers. It adds no members and only forwards the
' row or the dummy flag to its base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public MustInherit Class IfcObjectDefinition
		Inherits IfcRoot
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

	End Class
End Namespace
