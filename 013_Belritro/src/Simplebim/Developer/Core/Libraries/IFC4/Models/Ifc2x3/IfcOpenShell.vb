' Concrete wrapper for a connected-face-set row that adds no properties. Its model constructor
' attaches the instance to one table of the model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOpenShell
		Inherits IfcConnectedFaceSet
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(950088)
			Me.SetTable(table, False)
		End Sub


	End Class
End Namespace
