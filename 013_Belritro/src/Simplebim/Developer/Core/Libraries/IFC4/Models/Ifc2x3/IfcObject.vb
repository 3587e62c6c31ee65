' Abstract wrapper that adds a string ObjectType to the object-definition chain. Its constructors
' only pass the row or the dummy flag up to the base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public MustInherit Class IfcObject
		Inherits IfcObjectDefinition
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

		Public Property ObjectType As String
			Get
				Return Me.GetStringValue(903844)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(903844, value)
			End Set
		End Property


	End Class
End Namespace
