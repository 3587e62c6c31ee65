' Wraps a curve row as an offset curve whose BasisCurve property links to another curve wrapper.
' It is built from an existing row or attached to a model table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOffsetCurve2D
		Inherits IfcCurve
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(949476)
			Me.SetTable(table, False)
		End Sub

		Public Property BasisCurve As IfcCurve
			Get
				' Returns Nothing if the wrapper for the referenced row is not an IfcCurve.
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(949526)), IfcCurve)
			End Get
			Set(value As IfcCurve)
				Me.SetReferencedRow(949526, value.Row)
			End Set
		End Property

	End Class
End Namespace
