' Wraps an actor row as an occupant with one string PredefinedType. It is either created from an
' existing row or attached to a table of a model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOccupant
		Inherits IfcActor
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(949366)
			Me.SetTable(table, False)
		End Sub

		Public Property PredefinedType As String
			Get
				Return Me.GetStringValue(949406)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(949406, value)
			End Set
		End Property

	End Class
End Namespace
