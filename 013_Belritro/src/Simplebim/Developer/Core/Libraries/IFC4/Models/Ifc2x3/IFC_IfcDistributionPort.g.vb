Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	' <IfcDistributionPort> IfcDistributionPort EXPRESS ENTITY
	Public Class IfcDistributionPort
		Inherits IfcPort
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim tbl As Table = model.Tables(EXPRESSID_IfcDistributionPort)
			SetTable(tbl, False)
		End Sub

		''' <summary>
		''' *System parameter.
		''' </summary>
		Public Property FlowDirection() As String
			Get
				Return GetStringValue(EXPRESSID_IfcDistributionPort_FlowDirection)
			End Get
			Set(value As String)
				SetStringValueIfChanged(EXPRESSID_IfcDistributionPort_FlowDirection, value)
			End Set
		End Property


	End Class
End Namespace
