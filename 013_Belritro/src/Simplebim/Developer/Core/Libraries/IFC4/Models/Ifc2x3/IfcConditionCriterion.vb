' Wraps a condition criterion row and exposes its criterion date and time as a referenced entity,
' which Factory turns into a typed wrapper on each read.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconditioncriterion.htm
	''' </summary>
	Public Class IfcConditionCriterion
		Inherits IfcControl
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			SetTable(model.Tables(TableNames.IFCCONDITIONCRITERION), False)
		End Sub
		Public Property CriterionDateTime() As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.CRITERIONDATETIME))
			End Get
			Set(value As Ifc2x3Base)
				' The assigned value must not be Nothing, because its Row is read to store the
				' reference.
				SetReferencedRow(PropertyNames.CRITERIONDATETIME, value.Row)
			End Set
		End Property
	End Class
End Namespace
