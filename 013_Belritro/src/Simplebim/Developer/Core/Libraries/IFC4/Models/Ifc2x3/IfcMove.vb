' Wraps a data-model row as a task with two references to spatial structure elements. It either
' binds to an existing row or, when built from a model, attaches itself to one of that model's
' tables.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcMove
		Inherits IfcTask
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(1252668)
			Me.SetTable(table, False)
		End Sub

		Public Property MoveFrom As IfcSpatialStructureElement
			Get
				' TryCast returns Nothing, rather than throwing, when the wrapper made for the
				' referenced row is not a spatial structure element.
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(1282860)), IfcSpatialStructureElement)
			End Get
			Set(value As IfcSpatialStructureElement)
				Me.SetReferencedRow(1282860, value.Row)
			End Set
		End Property
		Public Property MoveTo As IfcSpatialStructureElement
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(1282910)), IfcSpatialStructureElement)
			End Get
			Set(value As IfcSpatialStructureElement)
				Me.SetReferencedRow(1282910, value.Row)
			End Set
		End Property

	End Class
End Namespace
