Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDistributionControlElementType> IfcDistributionControlElementType EXPRESS ENTITY
	Public MustInherit Class IfcDistributionControlElementType
		Inherits IfcDistributionElementType
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub


	End Class
End Namespace
