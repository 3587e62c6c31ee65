Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDistributionFlowElement> IfcDistributionFlowElement EXPRESS ENTITY
	Public Class IfcDistributionFlowElement
		Inherits IfcDistributionElement
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim tbl As Table = model.Tables(EXPRESSID_IfcDistributionFlowElement)
			SetTable(tbl, False)
		End Sub

	End Class
End Namespace
