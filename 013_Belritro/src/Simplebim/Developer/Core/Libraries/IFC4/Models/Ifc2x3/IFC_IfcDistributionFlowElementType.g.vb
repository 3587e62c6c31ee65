Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDistributionFlowElementType> IfcDistributionFlowElementType EXPRESS ENTITY
	Public MustInherit Class IfcDistributionFlowElementType
		Inherits IfcDistributionElementType
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

	End Class
End Namespace
