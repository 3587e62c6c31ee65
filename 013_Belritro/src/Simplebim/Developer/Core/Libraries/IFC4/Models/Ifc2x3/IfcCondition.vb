' Typed wrapper for a condition row that adds no attributes to IfcGroup; it either wraps an
' existing row or attaches to the model's condition table.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifccondition.htm
	''' </summary>
	Public Class IfcCondition
		Inherits IfcGroup
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONDITION), False)
		End Sub

	End Class
End Namespace
