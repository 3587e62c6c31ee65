' Abstract base for unit wrappers over a data-model row. It exposes a dimensional-exponents
' reference and a string unit type, and the getter and setter of each share one fixed key.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public MustInherit Class IfcNamedUnit
		Inherits Ifc2x3Base
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		''' No base constructor is named here, so Visual Basic implicitly calls the parameterless
		''' constructor of Ifc2x3Base.
		''' </summary>
		Protected Sub New(dummy As Boolean)
		End Sub

		Public Property Dimensions As IfcDimensionalExponents
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(919300)), IfcDimensionalExponents)
			End Get
			Set(value As IfcDimensionalExponents)
				Me.SetReferencedRow(919300, value.Row)
			End Set
		End Property
		Public Property UnitType As String
			Get
				Return Me.GetStringValue(919364)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(919364, value)
			End Set
		End Property

	End Class
End Namespace
