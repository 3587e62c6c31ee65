' Concrete subtraction-feature wrapper with no properties of its own. It wraps an existing row or
' is attached to a table of a given model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOpeningElement
		Inherits IfcFeatureElementSubtraction
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(950130)
			Me.SetTable(table, False)
		End Sub


	End Class
End Namespace
