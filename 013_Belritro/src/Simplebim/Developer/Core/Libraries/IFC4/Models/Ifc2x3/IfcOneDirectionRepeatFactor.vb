' Wraps a geometric representation item that holds one vector reference, RepeatFactor. It can be
' built from a row, from a model table, or by derived classes without a row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOneDirectionRepeatFactor
		Inherits IfcGeometricRepresentationItem
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		''' This constructor is Protected, so only derived classes can take this rowless path.
		''' </summary>
		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(1252700)
			Me.SetTable(table, False)
		End Sub

		Public Property RepeatFactor As IfcVector
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(1283098)), IfcVector)
			End Get
			Set(value As IfcVector)
				Me.SetReferencedRow(1283098, value.Row)
			End Set
		End Property

	End Class
End Namespace
