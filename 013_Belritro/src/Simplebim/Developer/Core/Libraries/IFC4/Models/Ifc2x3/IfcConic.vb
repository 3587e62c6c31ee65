' Abstract base for conic curve wrappers that holds the shared Position reference; subclasses
' either wrap a row or pass the flag on to IfcCurve.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifcconic.htm
	''' </summary>
	Public MustInherit Class IfcConic
		Inherits IfcCurve
		Protected Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Protected Sub New(ByVal dummy As Boolean)
			MyBase.New(dummy)
		End Sub
		Public Property Position() As Ifc2x3Base
			Get
				' Returns whatever wrapper Factory builds for the referenced row, with no type
				' check.
				Return Factory.GetWrapper(GetReferencedRow(PropertyNames.POSITION))
			End Get
			Set(value As Ifc2x3Base)
				SetReferencedRow(PropertyNames.POSITION, value.Row)
			End Set
		End Property
	End Class
End Namespace
