Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDistributionControlElement> IfcDistributionControlElement EXPRESS ENTITY
	Public Class IfcDistributionControlElement
		Inherits IfcDistributionElement
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim tbl As Table = model.Tables(EXPRESSID_IfcDistributionControlElement)
			SetTable(tbl, False)
		End Sub

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property ControlElementId() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDistributionControlElement_ControlElementId)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDistributionControlElement_ControlElementId, value)
			End Set
		End Property


	End Class
End Namespace
