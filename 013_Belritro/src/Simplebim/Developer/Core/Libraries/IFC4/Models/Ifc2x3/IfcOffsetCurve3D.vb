' Wraps a curve row as a three-dimensional offset curve with two references, a basis curve and a
' direction. The factory resolves each reference into a typed wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcOffsetCurve3D
		Inherits IfcCurve
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(949744)
			Me.SetTable(table, False)
		End Sub

		Public Property BasisCurve As IfcCurve
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(949794)), IfcCurve)
			End Get
			Set(value As IfcCurve)
				Me.SetReferencedRow(949794, value.Row)
			End Set
		End Property
		Public Property RefDirection As IfcDirection
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(950012)), IfcDirection)
			End Get
			Set(value As IfcDirection)
				' Passing Nothing fails here, because value.Row is read first. This setter must
				' use the same key as the getter, or the two will not agree.
				Me.SetReferencedRow(950012, value.Row)
			End Set
		End Property

	End Class
End Namespace
